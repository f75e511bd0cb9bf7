using System.Collections.ObjectModel;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;

namespace SelnoTix.UIInfrastructure.Ribbon
{
  /// <summary>
  /// A ribbon button: its command (or bindings for it), tooltip and child buttons, which the
  /// ribbon shows as a split button's menu.
  /// </summary>
  public class ASRibbonButton : ARibbonBase
  {
    private ImageSource m_LargeImage;
    private ImageSource m_SmallImage;

    public ASRibbonButton()
    {
      Children = new ObservableCollection<ARibbonBase>();
    }

    public ASRibbonButton(string text, ICommand command) : base(text)
    {
      Children = new ObservableCollection<ARibbonBase>();
      Command = command;
    }

    public ICommand Command { get; set; }
    public object CommandParameter { get; set; }
    public Binding CommandBinding { get; set; }
    public Binding CommandParameterBinding { get; set; }
    public string ToolTip { get; set; }
    public ObservableCollection<ARibbonBase> Children { get; set; }

    public ImageSource LargeImage
    {
      get { return m_LargeImage; }
      set
      {
        m_LargeImage = value;
        RaisePropertyChanged(nameof(LargeImage));
      }
    }

    public ImageSource SmallImage
    {
      get { return m_SmallImage; }
      set
      {
        m_SmallImage = value;
        RaisePropertyChanged(nameof(SmallImage));
      }
    }

    public Brush BackgroundColor { get; set; }
    public Brush BorderColor { get; set; }
    public bool SetBackgroundColor { get; set; }
    public bool SetBorderColor { get; set; }

    /// <summary>
    /// Ribbon images are files of the ribbon image folder.
    /// </summary>
    protected static ImageSource LoadRibbonImage(string image)
    {
      return BitmapLoader.Instance.Load(image, ImageCategory.RibbonImage);
    }
  }

  public class ARibbonBigButtonItem : ASRibbonButton
  {
    public ARibbonBigButtonItem()
    {
    }

    /// <param name="bindings">Binding of the button's enabled state.</param>
    /// <param name="keyboardToolTip">The keyboard shortcut shown as tooltip.</param>
    public ARibbonBigButtonItem(string text, ICommand command, string image, Binding bindings = null, string keyboardToolTip = null)
      : base(text, command)
    {
      LargeImage = LoadRibbonImage(image);
      IsEnabledBinding = bindings;
      ToolTip = keyboardToolTip;
    }

    public Binding IsEnabledBinding { get; set; }
  }

  public class ARibbonSmallButtonItem : ASRibbonButton
  {
    public ARibbonSmallButtonItem()
    {
    }

    public ARibbonSmallButtonItem(string text, ICommand command, string image) : base(text, command)
    {
      SmallImage = LoadRibbonImage(image);
    }
  }

  public class ARibbonBigToggleButtonItem : ARibbonBigButtonItem
  {
    public ARibbonBigToggleButtonItem(string text, ICommand command, string image, bool? isChecked, Binding isCheckedBinding, string keyboardToolTip = null)
      : base(text, command, image, null, keyboardToolTip)
    {
      IsChecked = isChecked;
      IsCheckedBinding = isCheckedBinding;
    }

    public bool? IsChecked { get; set; }
    public Binding IsCheckedBinding { get; set; }
  }

  /// <summary>
  /// A drop-down button without a command of its own; its children are shown in its menu.
  /// </summary>
  public class ASRibbonMenuButton : ASRibbonButton
  {
    public ASRibbonMenuButton(string text) : base(text, null)
    {
    }

    public Binding LargeImageBinding { get; set; }
  }
}
