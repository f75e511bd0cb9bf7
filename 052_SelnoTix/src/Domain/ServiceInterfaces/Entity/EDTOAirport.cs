using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
	/// <summary>
	/// Identifier and IATACode are independent strings, and either may be null after
	/// deserialization.
	/// </summary>
	[DataContract(Name = "Airport")]
	public class EDTOAirport
	{
		[DataMember]
		public string Identifier { get; set; }
		[DataMember]
		public string IATACode { get; set; }
		[DataMember]
		public string Name { get; set; }
		[DataMember]
		public EDTOSphericPoint Position { get; set; }
		[DataMember]
		public double Elevation { get; set; }

		/// <summary>The name ASFlight's validation gives the identifier; not a member of the contract.</summary>
		public string ICAOCode { get => Identifier; set => Identifier = value; }
	}
}
