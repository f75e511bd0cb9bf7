/*
 * Holds weather at one flight level: temperature, wind direction and correction as bare numbers,
 * and wind speed as an EDTOSpeed that carries its own unit.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "EDTOMeteorologicalData")]
	public class EDTOMeteorologicalData
	{
		[DataMember]
		public int FlightLevel { get; set; }
		[DataMember]
		public double Temperature { get; set; }
		[DataMember]
		public double WindDirection { get; set; }
		[DataMember]
		public EDTOSpeed WindVelocity { get; set; }
		[DataMember]
		public double WindCorrection { get; set; }
	}
}
