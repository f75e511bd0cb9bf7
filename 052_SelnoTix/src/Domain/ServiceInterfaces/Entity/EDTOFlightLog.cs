/*
 * Top-level flight log that combines the specification, times, pathway and weights. Through
 * IExtensibleDataObject, members it does not declare are kept in ExtensionData on read and written
 * back when it is serialized again.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "FlightLog")]
	public class EDTOFlightLog : IExtensibleDataObject
	{ 
		[DataMember]
		public EDTOFlightSpecification FlightSpecification { get; set; }
		[DataMember]
		public EDTOFlightTimes FlightTimes { get; set; }
		[DataMember]
		public EDTOPathwayData PathwayData { get; set; }
		[DataMember]
		public EDTOAircraftWeights AircraftWeights { get; set; }

		public System.Runtime.Serialization.ExtensionDataObject ExtensionData { get; set; }
	
	}
}
