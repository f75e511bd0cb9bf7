/*
 * Base for compartments and fuel tanks, each with an Identifier string and an ArmDefinition.
 * KnownType registers the four unit subtypes for serialization.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(CargoCompartment))]
    [KnownType(typeof(CrewCompartment))]
    [KnownType(typeof(FuelTank))]
    [KnownType(typeof(PassengerCompartment))]

    public class AircraftStructureUnit : EntityBase
    {
        public string Identifier { get; set; }
        public ArmDefinition Arm { get; set; }
    }
}
