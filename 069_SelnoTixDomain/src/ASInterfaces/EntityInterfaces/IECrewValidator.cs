using SelnoTix.Domain.Crew.Entity;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// Interface describing a crew validator.
	/// Implementing classes validator check CrewMember.
	/// </summary>
    public interface IECrewValidator
    {
		/// <summary>
		/// Checks if a CrewMember type passes a validation.
		/// </summary>
		/// <param name="crewMember">CrewMember</param>
		/// <returns>True if CrewMember passes validation</returns>
        bool IsCrewMemberAllowed(ICrewMember crewMember);
    }
}
