/*
 * Manages the crew placed in one compartment. Crew are added as a role and member pair, then
 * removed, counted and weighed. The compartment also exposes its role specification and a
 * free-space flag.
 */
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface describing a crew compartment
    /// </summary>
    public interface IECrewCompartment
    {
		void AddCrew( IECrewRole role, ICrewMember member );

		ASMass calculateWeight();

        ICollection<IECrew> Crew { get; }

        ICollection<IECrewRole> CrewRoles { get; }

		/// <summary>
		/// IECrewValidator declares the same IsCrewMemberAllowed check that this interface exposes.
		/// </summary>
		IECrewValidator CrewValidator { get; set; }

        ICollection<IECrew> GetCrew();

		IECrewCompartmentSpecification GetCrewCompartmentSpecification();

		bool HasFreeSpace { get; }

		bool IsCrewMemberAllowed( ICrewMember member );

		void RemoveCrew( IECrew crew );

		int TotalCrew();
    }
}
