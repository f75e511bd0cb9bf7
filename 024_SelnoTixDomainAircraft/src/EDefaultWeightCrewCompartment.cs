/*
 * Crew compartment that reports a default weight when nobody is assigned: an empty crew list gives
 * the first specification role's weight, otherwise the base sum. First throws when the
 * specification lists no roles.
 */
using System.Linq;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
	
	public class EDefaultWeightCrewCompartment : ECrewCompartment
	{
		
		public EDefaultWeightCrewCompartment(ECrewCompartmentSpecification eCrewCompartmentSpecification) : base(eCrewCompartmentSpecification)
		{
			crewList = new System.Collections.Generic.List<SelnoTix.Domain.ASInterfaces.EntityInterfaces.IECrew>();
		}
		
		public override SelnoTix.Utility.ASUnits.ASMass.ASMass calculateWeight()
		{
			if (crewList.Count > 0)
			{
				return base.calculateWeight();
			}
			else
			{
				return this.GetCrewCompartmentSpecification().CrewRoles.First().Weight;
			}
		}
	}
}
