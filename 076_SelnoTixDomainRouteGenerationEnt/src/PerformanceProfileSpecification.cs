/*
 * Picks a performance profile either by an integer Id or by a double Index, told apart by subtype.
 * FlightSpecification uses it for the climb, cruise and descent profiles.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class PerformanceProfileSpecification : EntityBase
    {
    }

    public class SimplePerformanceProfileSpecification : PerformanceProfileSpecification
    {
        public int Id { get; set; }
    }

    public class InterpolatedPerformanceProfileSpecification : PerformanceProfileSpecification
    {
        public double Index { get; set; }
    }
}
