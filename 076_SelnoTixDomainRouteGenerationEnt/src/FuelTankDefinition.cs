/*
 * Fuel tank base: either one simple capacity or a list of tanks, both registered through
 * KnownType.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(SimpleFuelTankDefinition))]
    [KnownType(typeof(FuelTankListDefinition))]
    public class FuelTankDefinition : EntityBase
    {
    }
}
