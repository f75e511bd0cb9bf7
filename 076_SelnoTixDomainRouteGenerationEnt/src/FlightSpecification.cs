/*
 * Describes one flight to calculate. It covers the aircraft; the departure, destination and
 * alternate airports with their routes and flight levels; cargo, crew and passenger loads; climb,
 * cruise and descent profiles; costs; winds; ATC data and calculation options. Several members are
 * base types, such as CargoLoadSpecification, PaxLoadSpecification, Winds and
 * FlightLevelSpecification, and their runtime subtype decides how the value is given. Each
 * alternate pairs an Airport with a Route and a nullable flight level, so null means no level is
 * fixed.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FlightSpecification : EntityBase
    {
        public ATCData ATCData { get; set; }

        /// <summary>
        /// The hourly aircraft cost, given as a Currency amount in its own unit.
        /// </summary>
        public Currency AircraftCostPerHour { get; set; }

        public AircraftSpecification AircraftDefinition { get; set; }

        public string AircraftTailNumber { get; set; }

        public string TypeOfAircraft { get; set; }

        public Airport AlternateAirport1 { get; set; }

        public Airport AlternateAirport2 { get; set; }

        public FlightCalculationOptions CalculationOptions { get; set; }

        public CargoLoadSpecification CargoLoadSpecification { get; set; }

        public PerformanceProfileSpecification ClimbProfile { get; set; }

        public PerformanceProfileSpecification CruiseProfile { get; set; }

        public PerformanceProfileSpecification DescendProfile { get; set; }

        public CrewLoadSpecification CrewLoadSpecification { get; set; }

        public Airport DepartureAirport { get; set; }

        public Airport DestinationAirport { get; set; }

        public List<Airport> ETOPSAlternates { get; set; }

        /// <summary>
        /// A nullable level that sits beside FlightLevelDefinition; both can be set at once.
        /// </summary>
        public int? FlightLevel { get; set; }

        public FlightLevelSpecification FlightLevelDefinition { get; set; }

        public int? FlightLevelToAlternate1 { get; set; }

        public int? FlightLevelToAlternate2 { get; set; }

        public string FlightNumber { get; set; }

        public int? FlightlevelTakeOffAlternate { get; set; }

        /// <summary>
        /// The fuel price per gallon, read in the unit of this Currency.
        /// </summary>
        public Currency FuelCostPerGallon { get; set; }

        public FlightFuelRules FuelRules { get; set; }

        public bool IncludeTCD { get; set; }

        /// <summary>
        /// A plain bool beside the ETOPSAlternates list; the two are not tied together here.
        /// </summary>
        public bool IsETOPSFlight { get; set; }

        public int? MassAndBalanceConfigurationId { get; set; }

        public PaxLoadSpecification PaxLoadSpecification { get; set; }

        public Route RouteToAlternate1 { get; set; }

        public Route RouteToAlternate2 { get; set; }

        public Route RouteToDestination { get; set; }

        public Route RouteToTakeOffAlternate { get; set; }

        public System.DateTime ScheduledTimeOfDeparture { get; set; }

        public Airport TakeOffAlternate { get; set; }

        public Winds Winds { get; set; }
    }
}
