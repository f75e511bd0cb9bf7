/*
 * Holds contingency-fuel settings under the DefaultContingency contract name: an airport,
 * percentage and minute values, and flags. The ERA and RCF variants derive from it.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// These KnownType entries let an ERA or RCF instance be serialized where EDTOContingency is
    /// declared, such as EDTOFuel.EraRcfContingency. Without them, that instance is rejected as an
    /// unexpected type.
    /// </summary>
    [DataContract(Name = "DefaultContingency")]
	[KnownType(typeof(EDTOContingencyERA))]
    [KnownType(typeof(EDTOContingencyRCF))]
	public class EDTOContingency
	{
		[DataMember]
		public EDTOAirport EraRcfAirport { get; set; }
		[DataMember]
		public bool IncludeContigencencyToAlternates { get; set; }
		[DataMember]
		public bool ContingencyFuelIsFixed { get; set; }
		[DataMember]
		public bool IncludeContigencyFuelInEndurance { get; set; }
		[DataMember]
		public EDTOWeight MinimumContingencyFuel { get; set; }
		[DataMember]
		public int ContigencyPercentage { get; set; }
		[DataMember]
		public int ContigencyMinutes { get; set; }
		[DataMember]
		public bool ContingencyMinutesIsLesser { get; set; }

		[DataMember]
		public int ContingencyFuelDepDestPercentage { get; set; }
		[DataMember]
		public int ContingencyFuelDepDestIfERAEnabledPercentage { get; set; }
		[DataMember]
		public int ContingencyFuelDestAltPercentage { get; set; }

		[DataMember]
		public bool IsERAAirportRequired { get; set; }
	}
}
