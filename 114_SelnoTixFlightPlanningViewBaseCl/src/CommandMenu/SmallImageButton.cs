/*
 * Menu item that pairs a WPF ICommand to run with a BitmapImage to show; both big image types
 * derive from it.
 */
namespace SelnoTix.FlightPlanningViewBaseClasses.CommandMenu
{
    public class SmallImageButton : MenuItemBase
    {
        public System.Windows.Input.ICommand Command { get; set; }
        public System.Windows.Media.Imaging.BitmapImage Image { get; set; }
    }
}
