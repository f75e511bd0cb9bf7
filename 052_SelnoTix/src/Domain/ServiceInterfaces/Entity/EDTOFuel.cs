/*
 * Holds fuel planning inputs: taxi, approach and minimum alternate fuel as weights, the fuel
 * policy, and one contingency object. That object may be the base type or its ERA or RCF subclass.
 * The RCF percentages and flags below sit directly on this class rather than on
 * EDTOContingencyRCF.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "Fuel")]
	public class EDTOFuel
	{
		[DataMember]
		public EDTOWeight TaxiOutFuel { get; set; }
		[DataMember]
		public EDTOWeight TaxiInFuel { get; set; }
		[DataMember]
		public EDTOWeight DestinationApproachFuel { get; set; }
		[DataMember]
		public EDTOWeight AlternateApproachFuel { get; set; }
		[DataMember]
		public EDTOWeight MinimumAlternateFuel { get; set; }
		[DataMember]
		public EDTOFuelPolicy FuelPolicy { get; set; }
		[DataMember]
		public EDTOContingency EraRcfContingency { get; set; }

		[DataMember]
		public int RCFFuelDPDestPercentage { get; set; }
		[DataMember]
		public int RCFFuelDepDest2IfERAEnabledPercentage { get; set; }
		[DataMember]
		public bool IsRCFERAAirportRequired { get; set; }
		[DataMember]
		public bool IsRCFERAFlight { get; set; }
		[DataMember]
		public int RCFFuelDepRCFDest2Percentage { get; set; }
		[DataMember]
		public int RCFFuelDEST2ALTNPercentage { get; set; }
	}
}
