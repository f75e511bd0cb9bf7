/*
 * Request carrying a flight log, a RequestID string, a decompression profile and escape airports;
 * unlike the drift-down request, it has no CalcParms.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using SelnoTix.Domain.ServiceInterfaces.Entity;



namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]	
	public class EscapeRoutingRequest
	{
		[DataMember]
		public EDTOFlightLog FlightLog { get; set; }
		
		[DataMember]
		public string RequestID { get; set; }

		[DataMember]
		public DecompressionProfile DecompressionProfile { get; set; }
		
		[DataMember]
		public IList<EscapeAndDriftdownAirport> EscapeAirports { get; set; }
	}
}
