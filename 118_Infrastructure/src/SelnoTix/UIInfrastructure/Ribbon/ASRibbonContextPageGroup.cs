using System.ComponentModel;
using System.Windows;
using System.Windows.Media;

namespace SelnoTix.UIInfrastructure.Ribbon
{
  /// <summary>
  /// Visibility changes are raised through the PropertyChanged event declared in this class, so
  /// listeners must subscribe to that event to see them.
  /// </summary>
  public class ASRibbonContextPageGroup : ASRibbonPageGroup, INotifyPropertyChanged
  {
    #region Private attributes
    private Visibility m_Visibility;
    #endregion

    #region Ctor

    /// <summary>
    /// Initializes a new instance of the <see cref="ASRibbonContextPageGroup"/> class.
    /// </summary>
    public ASRibbonContextPageGroup()
    {
      // Groups start visible. The field is set directly, so construction raises no change.
      m_Visibility = Visibility.Visible;
    }
    #endregion

    #region Public Properties

    /// <summary>
    /// Gets or sets the color of the context.
    /// </summary>
    /// <value>
    /// The color of the context.
    /// </value>
    public Color ContextColor { get; set; }

    /// <summary>
    /// Gets or sets the header.
    /// </summary>
    /// <value>
    /// The header.
    /// </value>
    public string Header { get; set; }

    /// <summary>
    /// Gets or sets the visibility.
    /// </summary>
    public Visibility Visibility
    {
      // ContextColor and Header have no change notification; only Visibility updates a bound view
      // after construction.
      get
      {
        return m_Visibility;
      }

      set
      {
        m_Visibility = value;
        // Raised on every set, even when the new value equals the old one.
        RaisePropertyChanged("Visibility");
      }
    }

    #endregion

    #region Private Methods
    /// <summary>
    /// With no subscribers the call does nothing.
    /// </summary>
    private void RaisePropertyChanged(string propertyName)
    {
      if (PropertyChanged != null)
      {
        PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
      }
    }

    #endregion

    #region INotifyPropertyChanged Properties

    public event PropertyChangedEventHandler PropertyChanged;

    #endregion
  }
}
