/*
 * Request naming a flight by FlightIdentifyer together with a set of CalcParms.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
	public class TESTEscapeRoutingAndDriftDownRequest
	{
		[DataMember]
		public FlightIdentifyer FlightIdentifyer { get; set; }

        /// <summary>
        /// DataMember sets no Name, so the lower-case member name is also the serialized element
        /// name.
        /// </summary>
        [DataMember]
        public CalcParms parameters { get; set; }
	}
}
