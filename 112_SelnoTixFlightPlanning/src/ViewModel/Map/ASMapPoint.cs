/*
 * Single map point. RealLocation holds the true coordinate, and SetLocation derives the displayed
 * Location, adding 360 to negative longitudes when isCrossing180 is set, so -170 becomes 190.
 * Location is null until SetLocation runs.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using Telerik.Windows.Controls.Map;

namespace SelnoTix.FlightPlanning.ViewModel.Map
{
    public class ASMapPoint : ASMapitem
    {
        public ASMapPoint()
        {
            // By default the point appears from zoom 5 and its text from zoom 6, both up to zoom
            // 20.
            TextZoomRange = new ZoomRange { Min = 6, Max = 20 };
            PointZoomRange = new ZoomRange { Min = 5, Max = 20 };
        }
        public ZoomRange TextZoomRange { get; set; }
        public ISphericalCoordinate RealLocation { get; set; }
        public Location Location { get; private set; }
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

        public string ToolTip { get; set; }
        public string Color { get; set; }
        public string PointLabel { get; set; }
        public ZoomRange PointZoomRange { get; set; }
    }
}
