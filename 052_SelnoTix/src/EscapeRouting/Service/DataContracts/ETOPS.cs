/*
 * Data contract holding the ETOPS crossing point as a Waypoint.
 */
using System.Runtime.Serialization;


namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	[DataContract(Name = "ETOPS")]
	public class ETOPS
	{		
		[DataMember]
		public Waypoint CrossingPoint { get; set; }
	}
}
