using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Defines an Airway
	/// </summary>
	public interface IEAirway : Identifiable<string>, System.IEquatable<IEAirway>
	{
		/// <summary>
		/// Numeric id kept beside the string Id.
		/// </summary>
		int IntId { get; set; }

		/// <summary>
		/// String id of the airway.
		/// </summary>
		string Id { get; set; }

		/// <summary>
		/// Starting FIR is the FIR identifier of the first member of this.Airways
		/// </summary>
		string StartFIR { get; }

		/// <summary>
		/// Ending FIR is the FIR identifier of the last member of this.Airways
		/// </summary>
		string EndFIR { get; }

		/// <summary>
		/// FIR identifiers of the airway, in order; StartFIR and EndFIR are its first and last.
		/// </summary>
		string[] FIRs { get; set; }

		/// <summary>
		/// Returns all FIRs of this.Airways as a string, separated by ' '
		/// </summary>
		string FIRString { get; }
	}


}
