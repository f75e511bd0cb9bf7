/*
 * Request pairing a flight specification with CalcParms given as OverrideParameters, identified by
 * a RequestID string.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System.Runtime.Serialization;




namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
	public class EscapeRoutingSetParmsRequest
	{
		[DataMember]
        public EDTOFlightSpecification FlightSpecification { get; set; }
		
		[DataMember]
		public CalcParms OverrideParameters { get; set; }

		[DataMember]
		public string RequestID { get; set; }

	}
}
