/*
 * Serializable point made of latitude, longitude and elevation doubles; no value is range-checked.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "SphericPoint")]
    public class EDTOSphericPoint
    {
        [DataMember]
        public double Latitude { get; set; }
        [DataMember]
        public double Longitude { get; set; }
        [DataMember]
        public double Elevation { get; set; }
    }
}
