/*
 * Cruise profile variant with no members of its own; both constructors hand straight to
 * EAircraftCruiseProfile, which creates the weight limit list.
 */
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
	public class EAircraftCostIndexedCruiseProfile : EAircraftCruiseProfile
	{

	    public EAircraftCostIndexedCruiseProfile() {}
		
		public EAircraftCostIndexedCruiseProfile(Dictionary<ASMass, Dictionary<ASISAPoint, ACCruisePerformance>> data) : base(data){}
	}
}
