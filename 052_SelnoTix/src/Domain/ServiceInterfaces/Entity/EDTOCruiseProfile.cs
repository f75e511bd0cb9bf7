using System;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	/// <summary>
	/// The contract name duplicates the cargo list's name, so both share one wire name.
	/// </summary>
	[DataContract(Name = "CargoCompartmentList")]
	public class EDTOCruiseProfile
	{
		[DataMember]
		public int Index { get; set; }
		[DataMember]
		public int Id { get; set; }
		[DataMember]
		public string Name { get; set; }
		[DataMember]
		public CruiseProfileType ProfileType { get; set; }
		[DataMember]
		public int HigherProfileId { get; set; }
		[DataMember]
		public int LowerProfileId { get; set; }
	}
}
