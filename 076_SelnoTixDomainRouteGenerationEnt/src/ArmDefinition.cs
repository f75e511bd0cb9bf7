/*
 * Base for arm definitions: a static arm is one fixed value, and a dynamic arm is a list of weight
 * and arm pairs.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(StaticArmDefinition))]
    [KnownType(typeof(DynamicArmDefinition))]
    public class ArmDefinition : EntityBase
    {
    }
}
