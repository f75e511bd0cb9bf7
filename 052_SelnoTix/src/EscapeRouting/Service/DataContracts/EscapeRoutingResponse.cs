/*
 * Result of an escape-routing call: a validity flag with error and message texts, a maximum
 * take-off weight, and pilot and planning reports as strings.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System;
using System.Runtime.Serialization;

namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
	public class EscapeRoutingResponse
	{		
		[DataMember]
		public bool IsValid { get; set; }
		
		[DataMember]
		public string Error { get; set; }
		
		[DataMember]
		public string Message { get; set; }
		
		[DataMember]
		public EDTOWeight MaxTakeOffWeight { get; set; }

		[DataMember]
		public String PilotReport { get; set; }

		[DataMember]
		public String PlanningReport { get; set; }
    }
}
