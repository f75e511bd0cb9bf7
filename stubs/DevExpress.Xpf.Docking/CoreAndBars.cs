// Stand-in for DevExpress WPF Core and Bars (DevExpress.Xpf.Core, DevExpress.Xpf.Bars), commercial
// libraries that can't be had here: the theme setting and the bar manager that the shell names.
using System.Windows.Controls;

namespace DevExpress.Xpf.Core
{
    public static class Theme
    {
        public const string Office2007BlackName = "Office2007Black";
    }

    /// <summary>
    /// The theme that DevExpress controls take when they are created.
    /// </summary>
    public static class ApplicationThemeHelper
    {
        public static string ApplicationThemeName { get; set; }
    }
}

namespace DevExpress.Xpf.Bars
{
    public class BarManager : ContentControl
    {
    }
}
