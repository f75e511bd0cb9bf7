/*
 * Captures flight state: the level, true airspeed as a value with a unit, ground speed as a bare
 * number, and accumulated time.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "EDTOFlightDat")]
	public class EDTOFlightData
	{
		[DataMember]
		public double FlightLevel { get; set; }
		[DataMember]
		public EDTOSpeed TrueAirSpeed { get; set; }
		[DataMember]
		public double GroundSpeed { get; set; }
		[DataMember]
		public EDTOTime AccumulatedTime { get; set; }
	}
}
