/*
 * Describes one aircraft for the service contract: identity strings, the unit its weights are
 * given in, true airspeed, type specification, ATC information and a numeric fuel bias.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "Aircraft")]
	public class EDTOAircraft
	{
		[DataMember]
		public string AircraftName { get; set; }
		[DataMember]
		public string AircraftTailNumber { get; set; }
		[DataMember]
		public WeightUnit AircraftWeightUnit { get; set; }
		[DataMember]
		public EDTOSpeed TrueAirSpeed { get; set; }
		[DataMember]
		public EDTOAircraftTypeSpecification AircraftTypeSpecification { get; set; }

		[DataMember]
		public EDTOAircraftATCInfo AircraftATCInfo { get; set; }

		[DataMember]
		public double FuelBias { get; set; }
	}
}
