using System;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	/// <summary>
	/// The contract name is the type's own name, distinct from the cargo list's wire name.
	/// </summary>
	[DataContract(Name = "EDTOCruiseProfile")]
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
