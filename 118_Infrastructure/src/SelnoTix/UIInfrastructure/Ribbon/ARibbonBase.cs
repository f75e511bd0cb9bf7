using System.ComponentModel;

namespace SelnoTix.UIInfrastructure.Ribbon
{
  /// <summary>
  /// Base class for the ribbon tree.
  /// </summary>
  public abstract class ARibbonBase : INotifyPropertyChanged
  {

    /// <summary>
    /// Ctor
    /// </summary>
    public ARibbonBase()
    {
    }

    /// <summary>
    /// Ctor
    /// </summary>
    public ARibbonBase(string text)
    {
      // Text and OrderPriority raise no PropertyChanged. Derived classes must call
      // RaisePropertyChanged for values the view has to refresh.
      Text = text;
    }

    #region Public Properties
    /// <summary>
    /// Gets or sets the text to display.
    /// </summary>
    /// <value>
    /// The text to display.
    /// </value>
    public string Text { get; set; }

    /// <summary>
    /// Gets or sets the order priority.
    /// </summary>
    /// <value>
    /// The order priority.
    /// </value>
    public int OrderPriority { get; set; }
    #endregion

    #region Public Methods
    /// <summary>
    /// Raises the property changed.
    /// </summary>
    /// <param name="propertyName">Name of the property.</param>
    protected void RaisePropertyChanged(string propertyName)
    {
      // With no subscribers the call does nothing.
      if (PropertyChanged != null)
      {
        PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
      }
    }
    #endregion

    #region INotifyPropertyChanged Events

    /// <summary>
    /// Occurs when [property changed].
    /// </summary>
    public event PropertyChangedEventHandler PropertyChanged;
    #endregion
  }
}
