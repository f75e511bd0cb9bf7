/*
 * Moves a route point in place by a distance from its current position, using the geography
 * library's Offset and overwriting the point's latitude and longitude.
 */
using SelnoTix.Geography.Calculations;
using SelnoTix.Utility.AtcRouteResolver.Contract;

namespace SelnoTix.Utility.AtcRouteResolver.Extensions
{
    internal static class AtcRoutePointExtensions
    {
        public static void Extendpoint(this RoutePoint point, int degrees, int distance)
        {
           // Offset receives the distance before the degrees, the reverse of this method's
           // parameter order.
           var destination = Destination.Offset(new Position() { Latitude = point.Latitude, Longitude = point.Longitude }, distance, degrees);
            point.Latitude = destination.Latitude;
            point.Longitude = destination.Longitude;

        }
    }
}
