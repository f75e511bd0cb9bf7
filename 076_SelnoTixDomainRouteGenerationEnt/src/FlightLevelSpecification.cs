/*
 * Gives a flight level as an optional upper bound. Subtypes refine it either into an exact,
 * nullable level or into an optimum search with a non-nullable lower bound.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FlightLevelSpecification : EntityBase
    {
        public int? UpperBound { get; set; }
    }

    public class ExactFlightLevelSpecification : FlightLevelSpecification
    {
        public int? FlightLevel { get; set; }
    }

    public class OptimumFlightLevelDefinition : FlightLevelSpecification
    {
        public int LowerBound { get; set; }
    }
}
