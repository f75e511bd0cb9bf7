/*
 * Collects the entries a check adds. CanExecute is true only while no entry has Severity Error or
 * above, so an empty result passes.
 */
using System.Collections.Generic;
using System.Linq;

namespace Infrastructure.Interfaces
{
  public class EnvoirementCheckResult
  {
    private List< EnvoirementCheckEntry > m_Entries;

    public EnvoirementCheckResult()
    {
      m_Entries = new List< EnvoirementCheckEntry >();
    }


    public void AddEntry( EnvoirementCheckEntry entry )
    {
      m_Entries.Add( entry );
    }

    public virtual bool CanExecute
    {
      get
      {
        bool canExecute = true;

        if ( m_Entries.Where( e => e.Severity >= SelnoTix.Utility.ASErrorHandling.SeverityLevel.Error ).Count() > 0 )
        {
          canExecute = false;
        }

        return canExecute;
      }
    }
    public IEnumerable< EnvoirementCheckEntry > Result
    {
      get
      {
        // This is a read-only view over the live list, so later AddEntry or Clear calls show
        // through it; NavConnectionCheck's entry counting relies on this.
        return m_Entries.AsReadOnly();
      }
    }

    public void Clear()
    {
      if ( m_Entries==null )
        return;

      m_Entries.Clear();
    }
  }
}
