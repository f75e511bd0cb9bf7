/*
 * Holds one crew section: its members plus a text identifier and a numeric id. CrewMembers starts
 * as an empty list, so new instances accept additions immediately.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "CrewSectionLoad")]
	public class EDTOCrewSectionLoad
	{
		public EDTOCrewSectionLoad()
		{ 
			this.CrewMembers = new List<EDTOCrewMember>();
		}

		[DataMember]
		public List<EDTOCrewMember> CrewMembers { get; set; }
		[DataMember]
		public string SectionIdentifier { get; set; }
		[DataMember]
		public int Id { get; set; }
	}
}
