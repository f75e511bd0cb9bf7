/*
 * Arm that varies with weight, given as an array of weight and arm pairs.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class DynamicArmDefinition : ArmDefinition
    {
        public WeightDependentArm[] Arms { get; set; }

    }
}
