/*
 * Holds the settings for working out SID and STAR segments: default distances, runway identifiers
 * and flags that choose full, longest, shortest or static calculation. The mode flags and
 * distances change inside an ASPropertyAutoTransaction, which is given this object and the names
 * of every property that may change together. Each setter adjusts the dependent flags first and
 * then commits. Full and longest turn each other off, shortest turns longest off, and static is
 * derived as neither full nor longest. The runway identifiers and auto-properties are plain and
 * skip the transaction.
 */
#region

using System.ComponentModel;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.Length;

#endregion

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
  public class ESIDSTARCalculationSpecification : INotifyPropertyTransactionEnabledObject, IESIDSTARCalculationSpecification
  {
    /// <summary>
    /// These fields are public, so they can be assigned directly and skip the transaction used by
    /// the DefaultSIDDistance and DefaultSTARDistance setters.
    /// </summary>
    public ASLength m_DefaultSIDDistance;
    public ASLength m_DefaultSTARDistance;
    private bool m_UseFullSIDSTAR;
    private bool m_UseLongestSIDSTAR;
    private bool m_UseShortestSIDSTAR;
    private string m_DepartureRunwayIdentifier;
    private string m_DestinationRunwayIdentifier;

    /// <summary>
    /// Starts in static mode because full and longest are both false.
    /// ShouldUseMissedApproachForAlternateRoutes is not set here and stays at the bool default,
    /// false.
    /// </summary>
    public ESIDSTARCalculationSpecification()
    {
      m_DefaultSIDDistance = new ASLength();
      m_DefaultSTARDistance = new ASLength();

      m_UseFullSIDSTAR = false;
      m_UseLongestSIDSTAR = false;
      m_UseShortestSIDSTAR = false;

      m_DepartureRunwayIdentifier = string.Empty;
      m_DestinationRunwayIdentifier = string.Empty;

      ForceUseNamedSid = false;
      ForceUseNamedStar = false;
      ShouldAddApproachEnrouteTransitionsToSTARList = false;
      ShouldAlwaysConnectApproachesToStars = false;
    }

    #region IESIDSTARCalculationSpecification Members

    public bool FullSIDSTARCalculation
    {
      get { return m_UseFullSIDSTAR; }
      set
      {
        // An equal value returns early, so no transaction is opened and nothing is committed.
        if (m_UseFullSIDSTAR != value)
        {
          // UseStaticSIDSTARDistance and UseLongestSIDSTAR are listed because turning full on
          // clears longest, which also changes the derived static value.
          using (ASPropertyAutoTransaction transaction = new ASPropertyAutoTransaction(this, "UseStaticSIDSTARDistance", "FullSIDSTARCalculation", "UseLongestSIDSTAR"))
          {
            m_UseFullSIDSTAR = value;

            if (m_UseFullSIDSTAR)
            {
              m_UseLongestSIDSTAR = false;
            }

            transaction.Commit();
          }
        }
      }
    }

    public bool UseShortestSIDSTAR
    {
      get { return m_UseShortestSIDSTAR; }
      set
      {
        if (m_UseShortestSIDSTAR != value)
        {
          using (ASPropertyAutoTransaction transaction = new ASPropertyAutoTransaction(this, "UseStaticSIDSTARDistance", "UseLongestSIDSTAR", "UseShortestSIDSTAR", "FullSIDSTARCalculation"))
          {
            m_UseShortestSIDSTAR = value;

            if (m_UseShortestSIDSTAR)
            {
              // The exclusion runs one way only: turning longest on does not clear shortest, and
              // shortest does not clear full.
              m_UseLongestSIDSTAR = false;
            }

            transaction.Commit();
          }
        }
      }
    }

    public bool UseLongestSIDSTAR
    {
      get { return m_UseLongestSIDSTAR; }
      set
      {
        if (m_UseLongestSIDSTAR != value)
        {
          using (ASPropertyAutoTransaction transaction = new ASPropertyAutoTransaction(this, "UseStaticSIDSTARDistance", "UseLongestSIDSTAR", "FullSIDSTARCalculation"))
          {
            m_UseLongestSIDSTAR = value;

            if (m_UseLongestSIDSTAR)
            {
              m_UseFullSIDSTAR = false;
            }

            transaction.Commit();
          }
        }
      }
    }

    public bool UseStaticSIDSTARDistance
    {
      // Derived, not stored: with full and longest both false this gives true, and turning either
      // one on makes it false.
      get { return (!m_UseFullSIDSTAR) && (!m_UseLongestSIDSTAR); }
      set
      {
        if (value != UseStaticSIDSTARDistance)
        {
          using (ASPropertyAutoTransaction transaction = new ASPropertyAutoTransaction(this, "UseStaticSIDSTARDistance", "UseLongestSIDSTAR", "FullSIDSTARCalculation"))
          {
            // Setting false while this is true turns no flag on, so the getter stays true even
            // though the transaction still commits.
            if (value)
            {
              m_UseLongestSIDSTAR = false;
              m_UseFullSIDSTAR = false;
            }

            transaction.Commit();
          }
        }
      }
    }

    public ASLength DefaultSIDDistance
    {
      get { return m_DefaultSIDDistance; }
      set
      {
        if (m_DefaultSIDDistance != value)
        {
          using (ASPropertyAutoTransaction transaction = new ASPropertyAutoTransaction(this, "DefaultSIDDistance"))
          {
            m_DefaultSIDDistance = value;

            transaction.Commit();
          }
        }
      }
    }

    public ASLength DefaultSTARDistance
    {
      get { return m_DefaultSTARDistance; }
      set
      {
        if (m_DefaultSTARDistance != value)
        {
          using (ASPropertyAutoTransaction transaction = new ASPropertyAutoTransaction(this, "DefaultSTARDistance"))
          {
            m_DefaultSTARDistance = value;

            transaction.Commit();
          }
        }
      }
    }

    public string DepartureRunwayIdentifier
    {
      get { return m_DepartureRunwayIdentifier; }
      // Plain setters with no change check and no transaction, unlike the mode flags.
      set { m_DepartureRunwayIdentifier = value; }
    }

    public string DestinationRunwayIdentifier
    {
      get { return m_DestinationRunwayIdentifier; }
      set { m_DestinationRunwayIdentifier = value; }
    }
    public bool ForceUseNamedSid { get; set; }
    public bool ForceUseNamedStar { get; set; }
    public bool ShouldUseMissedApproachForAlternateRoutes { get; set; }

    // Add approach enroute transitions to available star list.
    public bool ShouldAddApproachEnrouteTransitionsToSTARList { get; set; }

    // Add a sequence from the last fix in the stars to the approach connect fix.
    public bool ShouldAlwaysConnectApproachesToStars { get; set; }

    #endregion

    private void RaisePropertyChanged(string propertyName)
    {
      if (PropertyChanged != null)
        PropertyChanged(this, (new PropertyChangedEventArgs(propertyName)));
    }

    /// <summary>
    /// Returns the current delegate, which is null when nothing has subscribed, so code outside the
    /// class can raise PropertyChanged.
    /// </summary>
    public PropertyChangedEventHandler GetPropertyEventHandler()
    {
      return PropertyChanged;
    }

    public event PropertyChangedEventHandler PropertyChanged;
    public ITransactionController TransactionController { get; set; }
  }
}
