/*
 * Data contract for one ETOPS circle around an airport given by ICAO code. Distance, time and
 * circle type are kept as strings, and two booleans, ShowOnCB and ShowOnMap, control where the
 * circle is shown.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "ETOPSCircle")]
    public class EDTOETOPSCircle
    {
        [DataMember]
        public string AirportICAOCode { get; set; }

        [DataMember]
        public string FlightDistance { get; set; }

        [DataMember]
        public string FlightTime { get; set; }

        [DataMember]
        public string TypeOfCircle { get; set; }

        [DataMember]
        public bool ShowOnCB { get; set; }

        [DataMember]
        public bool ShowOnMap { get; set; }
    }
}
