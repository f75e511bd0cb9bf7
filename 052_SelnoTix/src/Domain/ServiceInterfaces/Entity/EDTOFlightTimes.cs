/*
 * Groups the time components of a flight plan, each as an EDTOTime: taxi, trip to destination, two
 * alternates, contingency, final reserve, extra, minimum required, actual, and ATC endurance. Each
 * is stored independently, and none is derived from the others.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "FlightTimes")]
	public class EDTOFlightTimes
	{
		[DataMember]
		public EDTOTime ATCEndurance { get; set; }
		[DataMember]
		public EDTOTime ActualTime { get; set; }
		[DataMember]
		public EDTOTime Alternate1Time { get; set; }
		[DataMember]
		public EDTOTime Alternate2Time { get; set; }
		[DataMember]
		public EDTOTime ContingencyTime { get; set; }
		[DataMember]
		public EDTOTime ExtraTime { get; set; }
		[DataMember]
		public EDTOTime FinalReserveTime { get; set; }
		[DataMember]
		public EDTOTime MinimumRequiredTime { get; set; }
		[DataMember]
		public EDTOTime TaxiTime { get; set; }
		[DataMember]
		public EDTOTime TimeToDestination { get; set; }
	}
}
