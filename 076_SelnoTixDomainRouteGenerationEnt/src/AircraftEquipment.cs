/*
 * Groups an aircraft's equipment: performance-based navigation flags, radio and navigation gear,
 * surveillance equipment and a SELCAL code kept as a free string.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftEquipment : EntityBase
    {
        public PerformanceBasedNavigationCapabilities PerformanceBasedNavigation { get; set; }
        public RadioAndNavigationEquipment RadioAndNavEquipment { get; set; }
        public string SELCALCode { get; set; }
        public SSREquipment SurveillanceEquipment { get; set; }
    }
}
