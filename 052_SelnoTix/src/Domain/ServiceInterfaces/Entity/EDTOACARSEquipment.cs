/*
 * Data contract of three independent yes-or-no datalink service flags, each serialized under its
 * property name in the ATCACARSEquipment contract.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "ATCACARSEquipment")]
	public class EDTOACARSEquipment
	{
		[DataMember]
		public bool FMCWPRACARS { get; set; }

		[DataMember]
		public bool DFIS { get; set; }

		[DataMember]										// Pre-departure clearance
		public bool PDC { get; set; }

	}
}
