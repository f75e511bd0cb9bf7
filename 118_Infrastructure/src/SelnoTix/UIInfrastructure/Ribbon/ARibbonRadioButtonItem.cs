/*
 * Models for ribbon radio choices. Each item carries a binding for its checked state and
 * appearance settings. The small and big variants add a command and a large image. The collection
 * item groups the choices in one observable collection.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;

namespace SelnoTix.UIInfrastructure.Ribbon
{
  /// <summary>
  /// One choice of a radio button collection.
  /// </summary>
  public class ARibbonRadioButtonItem : ARibbonBase
  {
    public ARibbonRadioButtonItem()
    {
    }

    public ARibbonRadioButtonItem(string text, Binding isCheckedBinding) : base(text)
    {
      IsCheckedBinding = isCheckedBinding;
    }

    public Binding IsCheckedBinding { get; set; }
    public ImageSource SmallImageSource { get; set; }
    public HorizontalAlignment HorizontalAlignment { get; set; }
    public HorizontalAlignment HorizontalContentAlignment { get; set; }
    public Brush BackgroundColor { get; set; }
    public Brush BorderColor { get; set; }
    public bool SetBackgroundColor { get; set; }
    public bool SetBorderColor { get; set; }
  }

  /// <summary>
  /// A radio choice that runs a command.
  /// </summary>
  public class ARibbonSmallRadioButtonItem : ARibbonRadioButtonItem
  {
    public ICommand Command { get; set; }
    public object CommandParameter { get; set; }
    /// <summary>
    /// A command can be given directly or as a binding; these are separate properties, and no
    /// constructor here sets either of them.
    /// </summary>
    public Binding CommandBinding { get; set; }
    public Binding CommandParameterBinding { get; set; }
  }

  /// <summary>
  /// Adds only LargeImage and declares no constructor, so it has just the parameterless one.
  /// </summary>
  public class ARibbonBigRadioButtonItem : ARibbonSmallRadioButtonItem
  {
    public ImageSource LargeImage { get; set; }
  }

  /// <summary>
  /// Mutually exclusive radio choices.
  /// </summary>
  public class ARibbonRadioButtonCollectionItem : ARibbonBase
  {
    public ARibbonRadioButtonCollectionItem()
    {
      // Created here so that choices can be added straight away; the public setter can still
      // replace the whole collection.
      RadioButtonsCollection = new ObservableCollection<ARibbonRadioButtonItem>();
    }

    public ObservableCollection<ARibbonRadioButtonItem> RadioButtonsCollection { get; set; }
  }
}
