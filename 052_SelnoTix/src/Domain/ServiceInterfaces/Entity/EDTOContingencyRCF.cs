/*
 * Extends the base contingency with a second destination alternate, an RCF waypoint and routes,
 * and a percentage toward a DPP alternate, serialized as RCFContingency.
 */
namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    using System.Runtime.Serialization;

    [DataContract(Name = "RCFContingency")]
    public class EDTOContingencyRCF: EDTOContingency
	{
		[DataMember]
		public EDTOAirport DestAltn2 { get; set; }
		[DataMember]
		public string RCFWaypoint { get; set; }
		[DataMember]
		public string RCFRoute { get; set; }
		[DataMember]
		public string RCFALTRoute { get; set; }
		[DataMember]
		public int ContigencyPercentageToDPPAlternate { get; set; }
	}
}
