/*
 * Lists the cargo load of each compartment section together with a total weight. The total is
 * stored independently and is not computed from the section loads.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "CargoCompartmentList")]
	public class EDTOCargoCompartmentList
	{
		public EDTOCargoCompartmentList()
		{
			this.SectionLoads = new List<EDTOCargoSectionLoad>();
		}

		[DataMember]
		public List<EDTOCargoSectionLoad> SectionLoads { get; set; }
		[DataMember]
		public EDTOWeight TotalCargoWeight { get; set; }
	}
}
