/*
 * Models contingency fuel as a base class with shared flags and a minimum fuel Weight. It has
 * three subtypes: a plain percentage, one based on an ERA airport, and a reduced contingency form
 * that adds a decision point, its own airport, an alternate and a route. FlightCalculationOptions
 * holds one through the base type, so callers must check the runtime type.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ContingencyStrategy : EntityBase
    {
        public bool ContingencyForAlternates { get; set; }

        public bool IncludeContingencyInEndurance { get; set; }

        public Weight MinimumContingencyFuel { get; set; }
    }

    public class DefaultContingenyStrategy : ContingencyStrategy
    {
        public int ContigencyPercentage { get; set; }
    }

    public class ERAContingencyStrategy : ContingencyStrategy
    {
        public Airport ERAAirport { get; set; }
    }

    public class ReducedContingencyFuelStrategy : ContingencyStrategy
    {
        public int ContigencyPercentage { get; set; }

        public string DescisionPoint { get; set; }

        public Airport RCFAirport { get; set; }

        public Airport RCFAirportAlternate { get; set; }

        public Route RCFRoute { get; set; }

        /// <summary>
        /// A second percentage, kept apart from ContigencyPercentage, for the second destination
        /// alternate.
        /// </summary>
        public int SecondDestinationAlternateContigencyPercentage { get; set; }
    }
}
