/*
 * Data contract for one point of flight data that bundles a list of meteorological records with
 * the waypoint, flight and fuel data for that point.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "EDTODataPoint")]
    public class EDTODataPoint
    {
        [DataMember]
        public List<EDTOMeteorologicalData> MetrologicalData { get; set; }

        [DataMember]
        public EDTOWaypointData WaypointData { get; set; }

        [DataMember]
        public EDTOFlightData FlightData { get; set; }

        [DataMember]
        public EDTOFuelData FuelData { get; set; }
    }
}
