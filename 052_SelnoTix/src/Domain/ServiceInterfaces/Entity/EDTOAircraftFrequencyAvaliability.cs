/*
 * Holds three emergency radio flags and converts them to and from a letter code, so ToString and
 * SelectEmergencyRadio round-trip.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "AircraftFrequencyAvaliability")]
	public class EDTOAircraftFrequencyAvaliability
	{
		[DataMember]
		public bool ELT { get; set; }
		[DataMember]
		public bool UHF { get; set; }
		[DataMember]
		public bool VHF { get; set; }

		public override string ToString()
		{
			return $"{string.Empty}" + (UHF ? ("U") : "") + (VHF ? ("V") : "") + (ELT ? ("E") : "");
		}

		/// <summary>
		/// Overwrites all three flags. Matching is case-sensitive, so "uv" clears them all, and a
		/// null code throws.
		/// </summary>
		public void SelectEmergencyRadio(string code)
		{
			this.UHF = code.Contains("U");
			this.ELT = code.Contains("E");
			this.VHF = code.Contains("V");
		}
	}
}
