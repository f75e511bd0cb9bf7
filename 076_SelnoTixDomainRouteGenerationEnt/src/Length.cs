/*
 * A length, stored as a double Value read in its LengthUnit.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Length : EntityBase
    {
        public LengthUnit Unit { get; set; }

        public double Value { get; set; }
    }
}
