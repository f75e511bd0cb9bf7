/*
 * Pairs a numeric speed value with its unit for serialization; no conversion happens here.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "Speed")]
    public class EDTOSpeed
    {
        [DataMember]
        public double Value { get; set; }
        [DataMember]
        public SpeedUnit Unit { get; set; }
    }
}
