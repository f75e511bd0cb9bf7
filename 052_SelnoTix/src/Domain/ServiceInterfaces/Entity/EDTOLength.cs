/*
 * Pairs a numeric distance with its LengthUnit. A new instance starts with Value at zero and Unit
 * at its default.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	[DataContract(Name = "Length")]
	public class EDTOLength
	{
		#region Constructors
		public EDTOLength()
		{ }
		#endregion Constructors

		#region Properties
		[DataMember]
		public double Value { get; set; }

		[DataMember]
		public LengthUnit Unit { get; set; }
		#endregion Properties
	}
}
