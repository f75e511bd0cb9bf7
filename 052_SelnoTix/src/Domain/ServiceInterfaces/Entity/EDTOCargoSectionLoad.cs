/*
 * Holds one cargo section's load weight, keyed by both a text section identifier and a numeric id.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "CargoSectionLoad")]
	public class EDTOCargoSectionLoad
	{
		[DataMember]
		public string SectionIdentifier { get; set; }
		[DataMember]
		public int Id { get; set; }
		[DataMember]
		public EDTOWeight CargoLoad { get; set; }
	}
}
