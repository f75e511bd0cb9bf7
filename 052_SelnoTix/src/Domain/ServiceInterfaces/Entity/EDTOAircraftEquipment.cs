/*
 * Bundles three equipment capability objects. Nothing here creates them, so each stays null until
 * it is assigned and callers must check before reading their flags.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "AircraftEquipment")]
	public class EDTOAircraftEquipment
	{
		[DataMember]
		public EDTORadioAndNavigationEquipment RadioAndNavEquipment { get; set; }
		[DataMember]
		public EDTOSSREquipment SurveillanceEquipment { get; set; }
		[DataMember]
		public EDTOPerformanceBasedNavigationCapabilities PerformanceBasedNavigation { get; set; }
	}
}
