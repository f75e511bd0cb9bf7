/*
 * Holds crew grouped by section. The constructor supplies an empty list, so a newly created
 * instance can take additions at once.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "CrewCompartmentList")]
	public class EDTOCrewCompartmentList
	{
		public EDTOCrewCompartmentList()
		{
			this.SectionLoads = new List<EDTOCrewSectionLoad>();
		}

		[DataMember]
		public List<EDTOCrewSectionLoad> SectionLoads { get; set; }
	}
}
