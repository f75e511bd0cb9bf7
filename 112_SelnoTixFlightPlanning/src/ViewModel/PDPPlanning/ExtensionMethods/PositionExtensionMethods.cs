/*
 * Extension helpers that format positions as text and measure distances between them, for
 * ICoordinate, ASPoint and clsPosition values, converting each value to clsPosition before the
 * work is done.
 */
using SelnoTix.Legacy.Navigation;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using System.Linq;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning.ExtensionMethods
{
    public static class PositionExtensionMethods
    {
        public static string FormatPosition(this ICoordinate position)
        {
            // Null formats as an empty string in each FormatPosition overload.
            if (position == null)
                return string.Empty;

            return new clsPosition(position.Latitude, position.Longitude).FormatPosition();
        }

        public static string FormatPosition(this ASPoint position)
        {
            if (position == null)
                return string.Empty;

            return position.Coordinate.FormatPosition();
        }

        public static string FormatPosition(this clsPosition position)
        {
            if (position == null)
                return string.Empty;

            return clsPosition.FormatATCPosition(position, false);
        }

        public static double CalculateDistance(this ASPoint fromPoint, ICoordinate toCoord)
        {
           return fromPoint.Coordinate.CalculateDistance(toCoord);
        }

        public static double CalculateDistance(this ICoordinate fromCoord, ASPoint toPoint)
        {
            // Mirror of the overload above with the roles swapped: the result is the distance from
            // fromCoord to toPoint's Coordinate.
            return fromCoord.CalculateDistance(toPoint.Coordinate);
        }

        public static double CalculateDistance(this ASPoint fromPoint, ASPoint toPoint)
        {
            // A null at either end yields a distance of 0 rather than an exception, so a 0 may
            // also mean a missing point.
            if (fromPoint == null || toPoint == null)
                return 0;

            // Only latitude and longitude are copied into clsPosition, so the distance ignores any
            // other data the points carry.
            var from = new clsPosition(fromPoint.Coordinate.Latitude, fromPoint.Coordinate.Longitude);
            var to = new clsPosition(toPoint.Coordinate.Latitude, toPoint.Coordinate.Longitude);

            return from.GCDistanceTo(to);
        }

        public static double CalculateDistance(this ICoordinate fromCoord, ICoordinate toCoord)
        {
            if (fromCoord == null || toCoord == null)
                return 0;

            var from = new clsPosition(fromCoord.Latitude, fromCoord.Longitude);
            var to = new clsPosition(toCoord.Latitude, toCoord.Longitude);

            return from.GCDistanceTo(to);
        }
    }
}
