/*
 * Groups an aircraft's ATC filing details: colour and markings, dinghies, equipment, available
 * frequencies, life jackets and survival gear.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftATCInfo : EntityBase
    {
        public string AircraftColorAndMarkings { get; set; }
        /// <summary>
        /// DingiesCapacity and NumberOfDingies are separate ints that both start at zero; nothing
        /// here checks one against the other.
        /// </summary>
        public int DingiesCapacity { get; set; }
        public string DingiesColor { get; set; }
        public bool DingiesCovered { get; set; }
        public AircraftEquipment Equipment { get; set; }
        public AircraftFrequencyAvailability FrequencyAvailability { get; set; }
        public AircraftLifeJacketEquipment LifeJacketEquipment { get; set; }
        public int NumberOfDingies { get; set; }
        public AircraftSurvivalEquipment SurvivalEquipment { get; set; }
    }
}
