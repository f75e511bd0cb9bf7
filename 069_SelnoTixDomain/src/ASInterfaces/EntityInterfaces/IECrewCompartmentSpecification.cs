/*
 * Holds a compartment's crew roles in an ISet, so equal roles are stored only once, together with
 * a weight.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	public interface IECrewCompartmentSpecification
    {
		void AddCrewRole(IECrewRole crewRole);

		ISet<IECrewRole> CrewRoles { get; set; }

		ASMass Weight { get; set; } 
	}
}
