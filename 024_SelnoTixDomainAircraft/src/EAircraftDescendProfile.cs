using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;

namespace SelnoTix.Domain.Aircraft
{
	/// <summary>
	/// Descent profile; interpolation is inherited from the base profile.
	/// </summary>
	public class EAircraftDescendProfile : EAircraftPerformanceProfile<EDescendPerformance>, IEAircraftDescendProfile
	{
		public EAircraftDescendProfile() {}
		
		public EAircraftDescendProfile(Dictionary<ASMass, Dictionary<ASISAPoint, EDescendPerformance>> data) : base(data){}

        /// <summary>
        /// Hides the base method to return the descent interface type.
        /// </summary>
        public new IEDescendPerformance GetPerformanceData(ASISAPoint point)
        {
            return base.GetPerformanceData(point);
        }

        public new IEDescendPerformance GetPerformanceData(ASMass weight, ASISAPoint point)
        {
            return base.GetPerformanceData(weight, point);
        }
    }
}
