/*
 * Wraps a single remaining-fuel weight under the EDTOFuelData contract name.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "EDTOFuelData")]
	public class EDTOFuelData
	{
		[DataMember]
		public EDTOWeight RemainingFuel { get; set; }
	}
}
