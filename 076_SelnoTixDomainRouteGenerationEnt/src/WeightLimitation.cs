/*
 * A weight limit tied to one ISA condition of a discrete cruise profile.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class WeightLimitation : EntityBase
    {
        public ISAPoint ISAPoint { get; set; }
        public Weight WeightLimit { get; set; }
    }
}
