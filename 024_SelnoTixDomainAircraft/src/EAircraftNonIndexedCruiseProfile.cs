/*
 * Cruise profile whose Index cannot be assigned: the override's setter throws
 * NotSupportedException, and the getter returns the base value, which no assignment through this
 * type can change.
 */
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Collections.Generic;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{	
	public class EAircraftNonIndexedCruiseProfile : EAircraftCruiseProfile
	{
	    public EAircraftNonIndexedCruiseProfile() {}
		
		public EAircraftNonIndexedCruiseProfile(Dictionary<ASMass, Dictionary<ASISAPoint, ACCruisePerformance>> data) : base(data){}

		public override int Index
		{
			set { throw new NotSupportedException();}
			get { return base.Index; }
		}
	}
}
