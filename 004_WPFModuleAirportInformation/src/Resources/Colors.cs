/*
 * Supplies the module's named colors as WPF brushes, each parsed from a standard color name by
 * ColorConverter. Every getter builds a new SolidColorBrush on each read, so callers never share
 * one brush instance and one caller's changes to its brush do not reach other callers.
 */
using System.Windows.Media;

namespace WPFModule.AirportInformation.Resources
{
    public static class Colors
    {
        public static SolidColorBrush SubHeaderFontColor
        {
            // ConvertFromInvariantString parses the name without regard to the current culture,
            // and the cast to Color unboxes the parsed result.
            get { return new SolidColorBrush((Color)new ColorConverter().ConvertFromInvariantString("DarkGray")); }

        }

        public static SolidColorBrush AreaBackground
        {
            get { return new SolidColorBrush((Color)new ColorConverter().ConvertFromInvariantString("LightGray")); }

        }

        public static SolidColorBrush AreaBorder
        {
            get { return new SolidColorBrush((Color)new ColorConverter().ConvertFromInvariantString("Black")); }

        }

        public static SolidColorBrush ButtonBorderConfirm
        {
            get { return new SolidColorBrush((Color)new ColorConverter().ConvertFromInvariantString("Green")); }

        }

        public static SolidColorBrush ButtonBorderCancel
        {
            get { return new SolidColorBrush((Color)new ColorConverter().ConvertFromInvariantString("DarkOrange")); }

        }
        public static SolidColorBrush ButtonBorderDelete
        {
            get { return new SolidColorBrush((Color)new ColorConverter().ConvertFromInvariantString("DarkRed")); }

        }
    }
}
