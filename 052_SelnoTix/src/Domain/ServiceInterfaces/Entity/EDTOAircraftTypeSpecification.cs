/*
 * Pairs an aircraft type with a free-text engine type. EDTOAircraft refers to it through
 * AircraftTypeSpecification.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "AircraftTypeSpecification")]
	public class EDTOAircraftTypeSpecification
	{
		[DataMember]
		public EDTOAircraftType AircraftType { get; set; }
		[DataMember]
		public string EngineType { get; set; }
	}
}
