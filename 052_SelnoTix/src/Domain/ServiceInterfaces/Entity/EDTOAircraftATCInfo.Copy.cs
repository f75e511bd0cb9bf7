/*
 * Data contract for aircraft ATC equipment and survival details that uses the same contract name
 * as EDTOAircraftATCInfo and declares the same members except Remarks. Both classes sit in one CLR
 * namespace and so share a contract namespace as well. A Remarks element read into this type is
 * discarded.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "AircraftATCInfo")]
    public class CopyOfEDTOAircraftATCInfo
    {
        [DataMember]
        public string AircraftColorAndMarkings { get; set; }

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
