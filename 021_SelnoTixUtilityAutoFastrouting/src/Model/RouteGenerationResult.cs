/*
 * Carries one generated route back to its caller: the ATC route text, the departure and
 * destination ICAO codes, and the legs. RouteGenerationResult takes all four in its constructor
 * and exposes them as get-only properties. RouteSegment, RoutePoint and RouteFlightLevel are
 * settable holders; a segment joins two points by a connection, a connection type and a flight
 * level.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASNAV.Entity;

namespace SelnoTix.Utility.AutoFastrouting.Model
{
    /// <summary>A generated route: its ATC route text, its airports and its legs.</summary>
    public class RouteGenerationResult
    {
        /// <summary>
        /// The list is kept as the same reference, so later changes the caller makes to it show in
        /// RouteSegments. No argument is checked for null.
        /// </summary>
        public RouteGenerationResult(string atcRoute, string departureAirportIcao, string destinationAirportIcao, List<RouteSegment> routeSegments)
        {
            ATCRoute = atcRoute;
            DepartureAirportIcao = departureAirportIcao;
            DestinationAirportIcao = destinationAirportIcao;
            RouteSegments = routeSegments;
        }

        public string ATCRoute { get; }
        public string DepartureAirportIcao { get; }
        public string DestinationAirportIcao { get; }
        public List<RouteSegment> RouteSegments { get; }
    }

    public class RouteSegment
    {
        public RoutePoint FromPoint { get; set; }
        public RoutePoint ToPoint { get; set; }
        public string Connection { get; set; }
        public RouteConnectionType ConnectionType { get; set; }
        public RouteFlightLevel FlightLevel { get; set; }
    }

    public class RoutePoint
    {
        public int PointId { get; set; }
        public string Identifier { get; set; }
        public Position Position { get; set; }
    }

    public class RouteFlightLevel
    {
        public FlightLevelUnit Unit { get; set; }
        public int Value { get; set; }
    }

    public enum FlightLevelUnit
    {
        FlightLevel
    }
}
