/*
 * Identifies an aircraft type by its ICAO designator and display name, plus its wake turbulence
 * category. It is held by EDTOAircraftTypeSpecification.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "AircraftType")]
    public class EDTOAircraftType
    {
        [DataMember]
        public string AircraftICAOId { get; set; }

        [DataMember]
        public string AircraftTypeName { get; set; }

        [DataMember]
        public EDTOAircraftWakeTurbulenceCategory WakeTurbulenceCategory { get; set; }
    }
}
