/*
 * Plain ribbon input models: a check box, a combo box, text boxes and a content holder. They carry
 * bindings and settings for a ribbon view to apply, and none of their properties raise change
 * notices.
 */
using System.Collections;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;

namespace SelnoTix.UIInfrastructure.Ribbon
{
  public class ASRibbonCheckBoxItem : ARibbonBase
  {
    public ASRibbonCheckBoxItem()
    {
    }

    public ASRibbonCheckBoxItem(string text, Binding isCheckedBinding, Binding isEnabledBinding) : base(text)
    {
      IsCheckedBinding = isCheckedBinding;
      IsEnabledBinding = isEnabledBinding;
    }

    public Binding IsCheckedBinding { get; set; }
    public Binding IsEnabledBinding { get; set; }
  }

  public class ASRibbonComboBox : ARibbonBase
  {
    public ImageSource Image { get; set; }
    /// <summary>
    /// A non-generic IEnumerable, so any collection can be passed; the chosen item travels through
    /// SelectedItemBinding.
    /// </summary>
    public IEnumerable Items { get; set; }
    public Binding SelectedItemBinding { get; set; }
  }

  public class ASRibbonTextBox : ARibbonBase
  {
    public ImageSource LargeImage { get; set; }
    public Binding TextBinding { get; set; }
  }

  /// <summary>
  /// A labelled text box with a button under it.
  /// </summary>
  public class ASRibbonPromptTextBox : ARibbonBase
  {
    public string Label { get; set; }
    public Binding TextBinding { get; set; }
    /// <summary>
    /// Width and Height stay 0 unless set.
    /// </summary>
    public double Width { get; set; }
    public double Height { get; set; }
    public TextWrapping TextWrapping { get; set; }
    public string ButtonLabel { get; set; }
    public ICommand ButtonCommand { get; set; }
    public Binding ButtonEnabledBinding { get; set; }
  }

  public class ASRibbonContentPresenter : ARibbonBase
  {
    public object Content { get; set; }
  }
}
