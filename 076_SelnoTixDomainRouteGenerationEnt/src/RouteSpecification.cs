/*
 * Describes the route to generate. Start and end are given both by airport and by point. It also
 * covers the aircraft, flight level, flight rule and type, traffic load, departure time, cost
 * function, direct-leg settings, path constraints and a route count. AvoidFIRS, NotViaPoints and
 * ViaPoints appear here and also inside PathOptions.
 */
using SelnoTix.Domain.RouteGeneration.Entities;
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class RouteSpecification : EntityBase
    {
        public AircraftSpecification AircraftDefinition { get; set; }

        public string AircraftTailNumber { get; set; }

        public IEnumerable<AirspaceIdentifier> AvoidFIRS { get; set; }

        public CostFunctionSpecification CostFunctionDefinition { get; set; }
        
        public DirectOptimizationSettings DirectOpimitization { get; set; }

        /// <summary>
        /// A non-nullable int beside FlightLevelDefinition, so it reads 0 when not set.
        /// </summary>
        public int FlightLevelField { get; set; }

        public FlightLevelSpecification FlightLevelDefinition { get; set; }

        /// <summary>
        /// Nullable, so null means no flight rule was given.
        /// </summary>
        public ATCFlightRule? FlightRule { get; set; }

        public Airport FromAirport { get; set; }

        public RouteNodeIdentifier FromPoint { get; set; }

        public bool IgnoreConstraints { get; set; }

        public IEnumerable<RouteNodeIdentifier> NotViaPoints { get; set; }

        /// <summary>
        /// An int that defaults to 0 when not set.
        /// </summary>
        public int NumberOfRoutes { get; set; }

        public PathOptions PathOptions { get; set; }

        public System.DateTime SceduledTimeOfDeparture { get; set; }

        public Airport ToAirport { get; set; }

        public RouteNodeIdentifier ToPoint { get; set; }

        public AircraftTraficLoadDefinition TraficLoad { get; set; }

        public ATCFlightType? TypeOfFlight { get; set; }

        public bool UseCALVELIADistance { get; set; }

        public IEnumerable<RouteNodeIdentifier> ViaPoints { get; set; }
    }
}
