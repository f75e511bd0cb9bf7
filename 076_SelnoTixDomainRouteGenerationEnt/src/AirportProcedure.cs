/*
 * Describes an airport arrival or departure procedure: its identifier, its runway, the main
 * waypoint path, the point where it joins the enroute route, and the transitions that may be flown
 * onto it.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AirportProcedure : EntityBase
    {
        public AirportProcedureIdentifier Id { get; set; }

        public IEnumerable<AirportEnrouteTransitionProcedure> AvailableTransitions { get; set; }

        public WaypointData EnrouteConnectingPoint { get; set; }

        /// <summary>
        /// Both flags are plain bools, so a procedure may be marked as both, or neither.
        /// </summary>
        public bool IsArrivalProcedure { get; set; }

        public bool IsDepartureProcedure { get; set; }

        public IEnumerable<WaypointData> MainPath { get; set; }

        public Runway Runway { get; set; }
    }
}
