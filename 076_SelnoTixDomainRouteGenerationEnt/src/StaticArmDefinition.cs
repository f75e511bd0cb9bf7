/*
 * Arm given as one fixed double that does not change with weight.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class StaticArmDefinition : ArmDefinition
    {
        public double Arm { get; set; }
    }
}
