/*
 * Data contract for the en-route part of a flight, given as a list of waypoints.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;


namespace SelnoTix.EscapeRouting.Service.DataContracts
{	
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
	public class Enroute
	{	
		[DataMember]
		public List<Waypoint> Waypoints { get; set; }
	}
}
