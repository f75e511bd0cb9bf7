/*
 * Names two alternative cruise profile ids and a lower weight used in flight level optimisation;
 * the ids are ints that default to 0.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FlightLevelOptimizationOptions : EntityBase
    {
        public int AlternativeCruiseProfileId { get; set; }

        public Weight LowerWeightCalculation { get; set; }
        
        public int SecondAlternativeCruiseProfileId { get; set; }
    }
}
