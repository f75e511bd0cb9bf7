/*
 * Four life jacket feature flags; each defaults to false, so an unset feature reads as absent.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftLifeJacketEquipment : EntityBase
    {
        public bool Flourescein { get; set; }
        public bool Lights { get; set; }
        public bool UHF { get; set; }
        public bool VHF { get; set; }
    }
}
