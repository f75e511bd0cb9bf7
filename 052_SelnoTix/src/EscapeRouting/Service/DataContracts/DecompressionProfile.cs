/*
 * Data contracts for a decompression profile: the total passenger oxygen time plus a list of
 * steps, each pairing an elapsed time with an altitude.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	[DataContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
	public class DecompressionProfile
	{
		[DataMember]
		public EDTOTime PaxOxygenSystemTotalMinutes { get; set; }

		[DataMember]
		public List<Step> Steps { get; set; }
	}

}

namespace SelnoTix.EscapeRouting.Service.DataContracts
{
	/// <summary>
	/// Without an explicit Namespace, this contract takes its default namespace from the CLR
	/// namespace, unlike DecompressionProfile, which sets its namespace directly.
	/// </summary>
	[DataContract(Name = "Step")]
	public class Step
	{
		[DataMember]
		public SelnoTix.Domain.ServiceInterfaces.Entity.EDTOTime ElapsedTime { get; set; }

		[DataMember]
		public double Altitude { get; set; }
	}
}
