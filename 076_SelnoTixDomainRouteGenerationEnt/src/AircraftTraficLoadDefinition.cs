/*
 * Empty base for traffic load definitions; AbsoluteTraficLoadDefinition extends it with one fixed
 * weight.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftTraficLoadDefinition : EntityBase
    {
    }
}
