/*
 * Data contract for aircraft details filed with ATC: colour and markings, remarks, dinghy count,
 * capacity, colour and cover, and nested equipment, frequency, life-jacket and survival-equipment
 * objects.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "AircraftATCInfo")]
    public class EDTOAircraftATCInfo
    {
        [DataMember]
        public string AircraftColorAndMarkings { get; set; }

        [DataMember]
        public string Remarks { get; set; }

        /// <summary>
        /// Dinghy count and capacity are plain ints, so an absent value reads as zero rather than
        /// null.
        /// </summary>
        [DataMember]
        public int NumberOfDinghies { get; set; }

        [DataMember]
        public int DinghiesCapacity { get; set; }

        [DataMember]
        public string DinghiesColor { get; set; }

        [DataMember]
        public bool DinghiesCovered { get; set; }

        [DataMember]
        public EDTOAircraftEquipment AircraftEquipment { get; set; }

        [DataMember]
        public EDTOAircraftFrequencyAvaliability AircraftFrequencyAvailability { get; set; }

        [DataMember]
        public EDTOAircraftLifeJacketEquipment AircraftLifeJacketEquipment { get; set; }

        [DataMember]
        public EDTOAircraftSurvivalEquipment AircraftSurvivalEquipment { get; set; }
    }
}
