/*
 * Groups an aircraft's radio and navigation, surveillance and performance-based navigation
 * capabilities into one data contract, with the same contract name and members as
 * EDTOAircraftEquipment.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "AircraftEquipment")]
	public class CopyOfEDTOAircraftEquipment
	{
		[DataMember]
		public EDTORadioAndNavigationEquipment RadioAndNavEquipment { get; set; }
		[DataMember]
		public EDTOSSREquipment SurveillanceEquipment { get; set; }
		[DataMember]
		public EDTOPerformanceBasedNavigationCapabilities PerformanceBasedNavigation { get; set; }
	}
}
