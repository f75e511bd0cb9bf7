/*
 * A weight, stored as a double Value read in its WeightUnit.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Weight : EntityBase
    {
        public WeightUnit Unit { get; set; }

        public double Value { get; set; }
    }
}
