/*
 * Four survival equipment flags (desert, maritime, polar, other), each false unless set.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftSurvivalEquipment : EntityBase
    {
        public bool Desert { get; set; }
        public bool Maritime { get; set; }
        public bool Other { get; set; }
        public bool Polar { get; set; }
    }
}
