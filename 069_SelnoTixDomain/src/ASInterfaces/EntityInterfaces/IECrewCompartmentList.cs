/*
 * Works across crew compartments by CrewType: it adds a member under a type, checks for room and
 * lists crew by type or all together. It also clears all crew and sums the total weight.
 */
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface describing a list of crew compartments
    /// </summary>
    public interface IECrewCompartmentList
    {
		void AddCrewByType(ICrewMember member, CrewType type);

		IEnumerable<IECrew> GetAllCrew();

		List<IECrew> GetCrew();

		List<IECrew> GetCrewByType(CrewType type);

		bool HasRoomFor(CrewType type);

		bool IsCrewMemberAllowed(ICrewMember crewMember);

		int NumberOfCrew();

		void RemoveAllCrew();

		ASMass TotalWeight { get; }
	}
}
