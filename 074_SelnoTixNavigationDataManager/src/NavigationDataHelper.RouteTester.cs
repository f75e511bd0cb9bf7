using System;
using System.Globalization;
using System.Linq;
using SelnoTix.Legacy.MapItems;

namespace SelnoTix.NavigationDataManager
{
    /// <summary>The look-ups the route tester makes in a NAV2 data set.</summary>
    public partial class NavigationDataHelper
    {
        /// <summary>True for the identifier of an enroute navaid or waypoint.</summary>
        public bool IsNAV(string id)
        {
            return GetAllWaypointsByIdentifier(id).Any();
        }

        public bool IsSid(string sidId, string airportId)
        {
            return GetSIDsForAirport(airportId).Any(s => s.Identifier == sidId);
        }

        public bool IsStar(string starId, string airportId)
        {
            return GetSTARsForAirport(airportId).Any(s => s.Identifier == starId);
        }

        /// <summary>The point of this identifier on the airway as a map item, null when the airway does not pass it.</summary>
        public clsMapItem FindNavMapItemOnAirwayFromNAV2(string pointId, string airwayId)
        {
            var point = NavRepo.Airways.Where(a => a.Identifier == airwayId)
                .SelectMany(a => a.Segments).SelectMany(s => new[] { s.From, s.To })
                .FirstOrDefault(p => p != null && p.Identifier == pointId);
            return point == null ? null : ConvertToMapItem(point);
        }

        /// <summary>
        /// The route with each waypoint that is named after its position written as that position
        /// in ICAO form: 5030N00815E, or 50N008E for whole degrees.
        /// </summary>
        public string ReplacePseudoWaypoints(string atcRoute)
        {
            var pseudo = NavRepo.PseudoNamedWaypoints.Values;
            return string.Join(" ", atcRoute.Split(' ').Select(token =>
            {
                var point = pseudo.FirstOrDefault(p => p.Identifier == token);
                return point == null ? token : IcaoPosition(point.Position.Latitude, point.Position.Longitude);
            }));
        }

        private static string IcaoPosition(double latitude, double longitude)
        {
            int latMinutes = (int)Math.Round(Math.Abs(latitude) * 60);
            int lonMinutes = (int)Math.Round(Math.Abs(longitude) * 60);
            string ns = latitude < 0 ? "S" : "N";
            string ew = longitude < 0 ? "W" : "E";
            if (latMinutes % 60 == 0 && lonMinutes % 60 == 0)
                return string.Format(CultureInfo.InvariantCulture, "{0:00}{1}{2:000}{3}", latMinutes / 60, ns, lonMinutes / 60, ew);
            return string.Format(CultureInfo.InvariantCulture, "{0:00}{1:00}{2}{3:000}{4:00}{5}", latMinutes / 60, latMinutes % 60, ns, lonMinutes / 60, lonMinutes % 60, ew);
        }
    }
}
