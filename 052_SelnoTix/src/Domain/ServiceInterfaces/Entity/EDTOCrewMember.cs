/*
 * Describes one crew member, also used as the flight's dispatcher, using text fields only. The
 * crew type is sent as a string rather than as an enum value.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "CrewMember")]
	public class EDTOCrewMember
	{
		[DataMember]
		public string Fullname { get; set; }
		[DataMember]
		public string GSMNumber { get; set; }
		[DataMember]
		public string IDNumber { get; set; }
		[DataMember]
		public string CrewMemberID { get; set; }
		[DataMember]
		public string CrewTypeEnumString { get; set; }
	}
}
