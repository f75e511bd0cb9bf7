/*
 * Cruise profile variant with no members of its own; both constructors forward to
 * EAircraftCruiseProfile, which creates the empty weight limit list.
 */
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
	public class EAircraftMachIndexedCruiseProfile : EAircraftCruiseProfile
	{

	    public EAircraftMachIndexedCruiseProfile() {}
		
		public EAircraftMachIndexedCruiseProfile(Dictionary<ASMass, Dictionary<ASISAPoint, ACCruisePerformance>> data) : base(data){}
	}
}
