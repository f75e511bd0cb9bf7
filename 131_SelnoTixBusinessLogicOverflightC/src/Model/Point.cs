/*
 * Plain mutable IPoint; the calculator fills only Identifier, Lat and Lon, and leaves the type,
 * accumulated distance and area links at their defaults.
 */
using SelnoTix.Utility.GeoTools;

namespace SelnoTix.BusinessLogic.OverflightCost.Model
{
    public class Point : IPoint
    {
        public string Identifier { get; set; }
        public double Lat { get; set; }
        public double Lon { get; set; }
        public string Meta { get; set; }
        public PointType Type { get; set; }
        public double DistanceAccumulated { get; set; }
        public IAreaInfo FromArea { get; set; }
        public IAreaInfo ToArea { get; set; }
    }
}
