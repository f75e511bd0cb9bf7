/*
 * Describes a named transition of an airport procedure as an ordered waypoint path. The arrival
 * and departure flags are independent, so a transition can be marked as either, both or neither.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AirportEnrouteTransitionProcedure : EntityBase
    {
        public string Identifier { get; set; }

        public bool IsArrival { get; set; }

        public bool IsDeparture { get; set; }
        
        public IEnumerable<WaypointData> Path { get; set; }
    }
}
