/*
 * Describes a generated route: its end airports, estimated time, flight level, initial speed,
 * length, ordered node path, report, SID and STAR procedures, and the ATC route string.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Route : EntityBase
    {
        public Airport DepartureAirport { get; set; }

        public Airport DestinationAirport { get; set; }

        public Time EstimatedFlightTime { get; set; }

        public int FlightLevel { get; set; }

        /// <summary>
        /// Speed is a struct, so this is never null; when unset it holds Unit 0 and Value 0.
        /// </summary>
        public Speed InitialSpeed { get; set; }

        public Length Length { get; set; }

        /// <summary>
        /// The ordered nodes of the route, each carrying its own accumulated distance and estimated
        /// flight data.
        /// </summary>
        public IEnumerable<RouteNode> Path { get; set; }

        public RouteReport Report { get; set; }

        public AirportProcedure Sid { get; set; }

        public AirportProcedure Star { get; set; }

        public string ATCRoute { get; set; }
    }
}
