using System;
using System.Linq;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// Helpers the flight domain calls on aircraft interfaces and strings.
    /// </summary>
    public static class ASFlightExtensionMethods
    {
        /// <summary>
        /// The aircraft entity behind the interface (null when it is another implementation).
        /// </summary>
        public static EAircraft AsEF(this IEAircraft aircraft) => aircraft as EAircraft;

        /// <summary>
        /// The aircraft type entity behind the interface (null when it is another implementation).
        /// </summary>
        public static EAircraftType AsEF(this IEAircraftType aircraftType) => aircraftType as EAircraftType;

        /// <summary>
        /// True when the text starts with one of the space-separated prefixes, e.g. "LPPC" with "LP LI GM LL".
        /// </summary>
        public static bool StringStartsWithAny(this string text, string prefixes)
        {
            if (text == null || prefixes == null)
            {
                return false;
            }
            return prefixes.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Any(text.StartsWith);
        }

        /// <summary>
        /// Of the waypoints with this identifier, the one nearest to the position (great-circle
        /// distance); null when the identifier is unknown.
        /// </summary>
        public static IPoint FindClosestWaypoint(this NAVDataHelper navDataHelper, string identifier, clsPosition position)
        {
            return navDataHelper.GetAllWaypointsByIdentifier(identifier)
                .Where(p => p.Position != null)
                .OrderBy(p => position.GCDistanceTo(new clsPosition(p.Position.Latitude, p.Position.Longitude)))
                .FirstOrDefault();
        }
    }
}
