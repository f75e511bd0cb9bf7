/*
 * One weight and arm pair inside a DynamicArmDefinition.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class WeightDependentArm : EntityBase
    {
        public double Arm { get; set; }
        public Weight Weight { get; set; }
    }
}
