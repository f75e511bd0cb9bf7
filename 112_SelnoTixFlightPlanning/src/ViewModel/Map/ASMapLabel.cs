/*
 * Map label whose display Location comes from RealLocation through SetLocation, which adds 360 to
 * negative longitudes when the map crosses the 180° meridian. Location stays null until that call,
 * and RealLocation must be set first.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using Telerik.Windows.Controls.Map;

namespace SelnoTix.FlightPlanning.ViewModel.Map
{
    public class ASMapLabel :ASMapitem
    {
        public ASMapLabel()
        {
            // Defaults: the text shows at zoom 6 to 20, and the point from zoom 5 to 20.
            TextZoomRange = new ZoomRange { Min = 6, Max = 20 };
            PointZoomRange = new ZoomRange { Min = 5, Max = 20 };
        }
        public ZoomRange TextZoomRange { get; set; }
        public Location Location { get; private set; }
        public ISphericalCoordinate RealLocation { get; set; }
        public void SetLocation(bool isCrossing180)
        {
            if (isCrossing180 && RealLocation.Longitude < 0)
            {
                Location = new Location(RealLocation.Latitude, RealLocation.Longitude + 360);
            }
            else
            {
                Location = new Location(RealLocation.Latitude, RealLocation.Longitude);
            }
        }
        public double XOffSet { get; set; }
        public double YOffSet { get; set; }
        public string ToolTip { get; set; }
        public string Color { get; set; }
        public string PointLabel { get; set; }
        public ZoomRange PointZoomRange { get; set; }
    }
}
