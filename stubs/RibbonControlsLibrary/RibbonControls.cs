// Stand-in for the Microsoft Ribbon for WPF (RibbonControlsLibrary), which NuGet does not serve: the
// controls that the suite uses, each a plain subclass of the ribbon control that the .NET Framework
// itself ships (System.Windows.Controls.Ribbon).
namespace Microsoft.Windows.Controls.Ribbon
{
    public class Ribbon : System.Windows.Controls.Ribbon.Ribbon { }

    public class RibbonTab : System.Windows.Controls.Ribbon.RibbonTab { }

    public class RibbonGroup : System.Windows.Controls.Ribbon.RibbonGroup { }

    public class RibbonButton : System.Windows.Controls.Ribbon.RibbonButton { }

    public class RibbonToggleButton : System.Windows.Controls.Ribbon.RibbonToggleButton { }

    public class RibbonSplitButton : System.Windows.Controls.Ribbon.RibbonSplitButton { }

    public class RibbonMenuButton : System.Windows.Controls.Ribbon.RibbonMenuButton { }

    public class RibbonMenuItem : System.Windows.Controls.Ribbon.RibbonMenuItem { }

    public class RibbonRadioButton : System.Windows.Controls.Ribbon.RibbonRadioButton { }

    public class RibbonCheckBox : System.Windows.Controls.Ribbon.RibbonCheckBox { }

    public class RibbonComboBox : System.Windows.Controls.Ribbon.RibbonComboBox { }

    public class RibbonTextBox : System.Windows.Controls.Ribbon.RibbonTextBox { }

    public class RibbonGallery : System.Windows.Controls.Ribbon.RibbonGallery { }

    public class RibbonGalleryCategory : System.Windows.Controls.Ribbon.RibbonGalleryCategory { }

    public class RibbonContentPresenter : System.Windows.Controls.Ribbon.RibbonContentPresenter { }

    public class RibbonContextualTabGroup : System.Windows.Controls.Ribbon.RibbonContextualTabGroup { }
}
