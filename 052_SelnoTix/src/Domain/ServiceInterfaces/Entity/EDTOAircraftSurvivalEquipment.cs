/*
 * Holds survival equipment flags and maps four of them to a letter code. ToString emits P, D, M, J
 * in that fixed order, and SelectSurvivalEquipments sets each flag from whether its letter appears
 * anywhere in the code.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "AircraftSurvivalEquipment")]
	public class EDTOAircraftSurvivalEquipment
	{
		[DataMember]
		public bool Desert { get; set; }
		[DataMember]
		public bool Maritime { get; set; }
		[DataMember]
		public bool Polar { get; set; }
		[DataMember]
		public bool Jungle { get; set; }
		/// <summary>
		/// Takes no part in the letter code, so SelectSurvivalEquipments leaves it unchanged.
		/// </summary>
		[DataMember]
		public bool Other { get; set; }

		public override string ToString()
		{
			return $"{string.Empty}" + (Polar ? ("P") : "") + (Desert ? ("D") : "") + (Maritime ? ("M") : "") + (Jungle ? ("J") : "");
		}

		public void SelectSurvivalEquipments(string code)
		{
			this.Polar = code.Contains("P");
			this.Desert = code.Contains("D");
			this.Maritime = code.Contains("M");
			this.Jungle = code.Contains("J");
		}
	}
}
