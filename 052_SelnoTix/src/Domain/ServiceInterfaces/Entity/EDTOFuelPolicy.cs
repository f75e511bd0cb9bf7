/*
 * Holds fuel policy settings: the policy kind as a string, an integer minimum gain or loss, and
 * two weights.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "FuelPolicy")]
	public class EDTOFuelPolicy
	{
		[DataMember]
		public string FuelPolicyEnumString { get; set; }
		[DataMember]
		public int MinimumGainLoss { get; set; }
		[DataMember]
		public EDTOWeight MassValue { get; set; }
		[DataMember]
		public EDTOWeight CompanyFuel { get; set; }
	}
}
