using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.Utility.ASGeometry.GeoUtils
{
    /// <summary>
    /// Contains various Geo-Helper functions
    /// </summary>
    public class GeoUtils
    {
        /// <summary>
        /// SRID 4326 is WGS 84 latitude and longitude.
        /// </summary>
        public const int Srid = 4326;

        public enum SqlGeometryTypes // Defines a list of Types that are usable in SQL Geometry
        {
            Point = 0,
            LineString,
            CircularString,
            CompoundCurve,
            Polygon,
            CurvePolygon,
            GeometryCollection,
            MultiPoint,
            MultiLineString,
            MultiPolygon,
            FullGlobe
        }

        /// <summary>
        /// Check ASLocation List for crossing 180deg meridian line over `Longitude`
        /// </summary>
        /// <param name="locations"></param>
        /// <returns><c>true</c> if [is crossing180 meridian line] [the specified locations]; otherwise, <c>false</c>.</returns>
        public static bool IsCrossing180MeridianLine(List<ISphericalCoordinate> locations)
        {
            // A null or empty list is treated as not crossing.
            if (locations == null || !locations.Any())
            {
                return false;
            }

            // Only the points with the lowest and highest longitude are tested; the order of the
            // points in between is not used.
            var locationOrderLongitude = locations.OrderBy(x => x.Longitude);
            var minLocation = locationOrderLongitude.First();
            var maxLocation = locationOrderLongitude.Last();
            // With a single location, or when the min and max are the same point, no line can be
            // tested.
            if (minLocation.Longitude == maxLocation.Longitude && minLocation.Latitude == maxLocation.Latitude)
            {
                return false;
            }
            return CrossingCalculator.IsGreatCircleLineCrossing180(minLocation,
                maxLocation);
        }

        /// <summary>
        /// Check ASLocation List for crossing 180deg meridian line over `Longitude`
        /// </summary>
        /// <param name="polyLine"></param>
        /// <returns><c>true</c> if [is crossing180 meridian line] [the specified locations]; otherwise, <c>false</c>.</returns>
        public static bool IsCrossing180MeridianLine(ASPolyline polyLine)
        {
            if (polyLine == null || !polyLine.Any())
            {
                return false;
            }

            // This is the same approach as the list overload: only the points with the extreme
            // longitudes are joined.
            var locationOrderLongitude = polyLine.OrderBy(x => x.SpherePos2D.Longitude);
            var minLocation = MapLocation(locationOrderLongitude.First());
            var maxLocation = MapLocation(locationOrderLongitude.Last());
            if (minLocation.Longitude == maxLocation.Longitude && minLocation.Latitude == maxLocation.Latitude)
            {
                return false;
            }
            return CrossingCalculator.IsGreatCircleLineCrossing180(minLocation,
                maxLocation);
        }

        /// <summary>
        /// The sphere position of the point is returned directly.
        /// </summary>
        private static ISphericalCoordinate MapLocation(ASPoint point)
        {
            return point.SpherePos2D;
        }
    }
}
