// Stand-in for Telerik UI for WPF (see Controls.cs): the ribbon window, ribbon view, tab control and
// theme manager that 132's main window uses, each a plain subclass of the nearest WPF control.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Telerik.Windows.Controls
{
    public class RadRibbonWindow : Window
    {
    }

    public class RadRibbonContextualGroup : FrameworkElement
    {
    }

    public class RadRibbonView : Selector
    {
        public System.Collections.ObjectModel.Collection<RadRibbonContextualGroup> ContextualGroups { get; } =
            new System.Collections.ObjectModel.Collection<RadRibbonContextualGroup>();
    }

    public partial class RadTabControl : TabControl
    {
    }

    public class RadTabItem : TabItem
    {
    }

    public class SummerTheme : Theme
    {
    }

    /// <summary>The theme the application's controls take.</summary>
    public static class StyleManager
    {
        public static Theme ApplicationTheme { get; set; }
    }
}
