/*
 * Request to the escape-routing service carrying a flight log, CalcParms given as
 * OverrideParameters, a decompression profile and the candidate escape airports.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]	
	public class EscapeRoutingAndDriftDownRequest
	{
		[DataMember]
		public EDTOFlightLog FlightLog { get; set; }
		
		[DataMember]
		public CalcParms OverrideParameters { get; set; }

		[DataMember]
		public DecompressionProfile DecompressionProfile { get; set; }
		
		[DataMember]
        public IList<EscapeAndDriftdownAirport> EscapeAirports { get; set; }
	}
}
