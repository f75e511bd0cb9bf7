/*
 * Wraps a domain route point for display, reading each property through the wrapped point on every
 * access instead of caching it.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Legacy.Navigation;

namespace SelnoTix.UIUtilities.Route
{
    public class RoutePointViewItem : IRoutePointViewItem
    {
        public IERoutePoint RoutePoint { get; }
        
        public RoutePointViewItem(IERoutePoint routePoint)
        {
            RoutePoint = routePoint;
        }

        public string Waypoint => RoutePoint.PointId;

        public string Name => RoutePoint.Name;

        public ICoordinate Coordinate => RoutePoint.Position.Coordinate;

        public string CoordinateString => ExtractCoordinateString(RoutePoint);

        private static string ExtractCoordinateString(IERoutePoint routePoint)
        {
            // Prefers the 2D sphere position, formatted through clsPosition from its latitude and
            // longitude; when that is null, falls back to the text of the position's Coordinate.
            var sphereCoord2D = routePoint.Position.SpherePos2D;
            return sphereCoord2D == null
                ? routePoint.Position.Coordinate.ToString()
                : new clsPosition(sphereCoord2D.Latitude, sphereCoord2D.Longitude).ToString();
        }
    }
}
