/*
 * Holds three serializable flags that the radio and navigation equipment class writes as M1, M2
 * and M3 and sets from those codes.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "RTFEquipment")]
    public class EDTORTFEquipment
    {
        [DataMember]
        public bool RTFSATCOMINMARSAT { get; set; }
        [DataMember]
        public bool RTFSATCOMMTSAT { get; set; }
        [DataMember]
        public bool RTFSATCOMIRDIUM { get; set; }

    }
}
