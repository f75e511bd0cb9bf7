/*
 * Holds the ModeS capability flags as a serializable contract; the SSR equipment class sets them
 * when parsing a code string and reads them when building one.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "ModeSCapabilities")]
    public class EDTOModeSCapabilities
    {
        [DataMember]
        public bool ModeSCapable { get; set; }
        [DataMember]
        public bool AircraftIdentification { get; set; }
        [DataMember]
        public bool PressureAltitude { get; set; }
        [DataMember]
        public bool ExtendedSquitterADSB { get; set; }
        [DataMember]
        public bool EnhancedSurveillance { get; set; }
    }
}
