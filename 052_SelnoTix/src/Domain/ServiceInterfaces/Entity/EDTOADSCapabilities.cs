/*
 * Data contract of eight independent capability flags in four pairs. In the first three pairs, one
 * flag marks output only and the other marks two-way use, and each flag defaults to false when it
 * is not set.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "ADSCapabilities")]
	public class EDTOADSCapabilities
	{
		[DataMember]
		public bool ADSB1090Out { get; set; }
		[DataMember]
		public bool ADSB1090InOut { get; set; }

		[DataMember]
		public bool ADSBUATOut { get; set; }
		[DataMember]
		public bool ADSBUATInOut { get; set; }

		[DataMember]
		public bool ADSVDLMode4Out { get; set; }
		[DataMember]
		public bool ADSVDLMode4OutIn { get; set; }

		[DataMember]
		public bool ADSCFANS1A { get; set; }
		[DataMember]
		public bool ADSCATN { get; set; }
	}
}
