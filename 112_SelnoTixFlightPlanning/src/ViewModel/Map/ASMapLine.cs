/*
 * Polyline for the map. Callers fill MapPoints with ASMapPoint items that carry RealLocation, then
 * SetLocations converts each one into a Location in Points, adding 360 to negative longitudes when
 * isCrossing180 is true.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.GeoUtils;
using System.Collections.Generic;
using Telerik.Windows.Controls.Map;

namespace SelnoTix.FlightPlanning.ViewModel.Map
{
    public class ASMapLine : ASMapitem
    {
        public ASMapLine()
        {
            ZoomRange = new ZoomRange();
            Points = new LocationCollection();
            MapPoints = new List<ASMapPoint>();
            // Lines default to a thickness of 2 unless it is set.
            LineThickness = 2;
        }

        public string StrokeDashArray { get; set; }
        public double LineThickness { get; set; }
        public ZoomRange ZoomRange { get; set; }
        public LocationCollection Points { get; set; }
        public List<ASMapPoint> MapPoints { get; set; } // if points are crossing 180 meridial line convert them
        public string Name { get; set; }
        public void SetLocations(bool isCrossing180)
        {
            // Appends to Points without clearing it, so points keep the MapPoints order, and a
            // second call adds the whole list again.
            foreach (var item in MapPoints)
            {
                if (isCrossing180 && item.RealLocation.Longitude < 0)
                {
                    Points.Add(new Location(item.RealLocation.Latitude, item.RealLocation.Longitude + 360));
                }
                else
                {
                    Points.Add(new Location(item.RealLocation.Latitude, item.RealLocation.Longitude));
                }
                
            }
        }
        public string Color { get; set; }
    }
}
