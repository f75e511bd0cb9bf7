/*
 * Data contract for one route point: an ID and WPType; longitude, latitude, elevation, altitude
 * and speed as doubles; the ETO time; FOB as an integer; and the weather there.
 */
using System;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.EscapeRouting.Service.DataContracts
{	
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
	public class Waypoint
	{		
		[DataMember]
		public string ID { get; set; }
		
		[DataMember]
		public WPType Type { get; set; }
		
		[DataMember]
		public double Longitude { get; set; }
		
		[DataMember]
		public double Latitude { get; set; }
		
		[DataMember]
		public double Elevation { get; set; }
		
		[DataMember]
		public double Altitude { get; set; }
		
		[DataMember]
		public double Speed { get; set; }
		
		[DataMember]
		public DateTime ETO { get; set; }
		
		[DataMember]
		public int FOB { get; set; }

		[DataMember]
		public WeatherConditions Weather { get; set; }
	}
}
