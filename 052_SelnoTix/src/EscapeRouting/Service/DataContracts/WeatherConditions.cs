/*
 * Data contract for weather at a point: temperature as a double, wind direction as an integer and
 * wind speed as an EDTOSpeed.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System.Runtime.Serialization;

namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
	public class WeatherConditions
	{
		[DataMember]
		public double Temperature { get; set; }

		[DataMember ]
		public int WindDirection { get; set; }
		
		[DataMember]
		public EDTOSpeed WindSpeed { get; set; }
	}
}
