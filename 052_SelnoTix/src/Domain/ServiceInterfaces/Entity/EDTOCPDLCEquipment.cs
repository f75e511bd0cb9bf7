using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// These are CPDLC capability flags, one per datalink and SATCOM path.
    /// </summary>
    [DataContract(Name = "CPDLCEquipment")]
	public class EDTOCPDLCEquipment
	{
		[DataMember] // Controller/Pilot datalink communications (CPDLC) elementary ATN communication either VHF Datalink (VDL) Mode 2 or Aircraft Communications Addressing and Reporting System (ACARS) over VHF Datalink (VDL) Mode 2
		public bool ATNVDLMode2 { get; set; }
		[DataMember]
		public bool FANS1AHFDL { get; set; }
		[DataMember]
		public bool FANS1AVDLModeA { get; set; }
		[DataMember]
		public bool FANS1AVDLMode2 { get; set; }
		[DataMember]
		public bool FANS1ASATCOMINMARSAT { get; set; }
		[DataMember]
		public bool FANS1ASATCOMMTSAT { get; set; }
		[DataMember]
		public bool FANS1ASATCOMIRDIUM { get; set; }
	}
}
