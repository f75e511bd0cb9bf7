/*
 * Data contract wrapping an integer flight id.
 */
using System.Runtime.Serialization;


namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	[DataContract(Name = "FlightIdentifyer")]
	public class FlightIdentifyer
	{
		[DataMember]
		public int FlightID { get; set; }
	}
}
