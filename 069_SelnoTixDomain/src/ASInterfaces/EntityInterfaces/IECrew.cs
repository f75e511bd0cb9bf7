/*
 * Pairs one crew member with the crew role that member fills.
 */
using SelnoTix.Domain.Crew.Entity;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	public interface IECrew
	{
		ICrewMember CrewMember { get; }

		IECrewRole CrewRole { get; }
	}
}
