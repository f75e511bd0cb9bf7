/*
 * Descent table keyed by weight and ISA point. Both PerformInterpolation overrides reduce their
 * inputs to plain numbers and share one private interpolate helper, so fuel, time and distance are
 * blended the same way whether the x axis is flight level or mass in pounds. The
 * GetPerformanceData methods hide the base ones to return the descent interface.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;
using System.Collections.Generic;

namespace SelnoTix.Domain.Aircraft
{
	public class EAircraftDescendProfile : EAircraftPerformanceProfile<EDescendPerformance>, IEAircraftDescendProfile
	{
		public EAircraftDescendProfile() {}
		
		public EAircraftDescendProfile(Dictionary<ASMass, Dictionary<ASISAPoint, EDescendPerformance>> data) : base(data){}

        /// <summary>
        /// Hides the base method to return the descent interface type.
        /// </summary>
        /// <summary>
        /// Interpolates fuel, time and distance between two flight levels of one weight.
        /// </summary>
        protected override EDescendPerformance PerformInterpolation(KeyValuePair<ASISAPoint, EDescendPerformance> lowValue, KeyValuePair<ASISAPoint, EDescendPerformance> highValue, ASISAPoint wishedPoint)
        {
            // Only the flight levels reach the helper; the temperature deviation of the keys is
            // not passed on.
            return interpolate(lowValue.Value, lowValue.Key.FlightLevel.Level, highValue.Value, highValue.Key.FlightLevel.Level, wishedPoint.FlightLevel.Level);
        }

        /// <summary>
        /// Interpolates fuel, time and distance between two weights at one point, working in pounds.
        /// </summary>
        protected override EDescendPerformance PerformInterpolation(KeyValuePair<ASISAPoint, EDescendPerformance> lowValue, ASMass lowWeight, KeyValuePair<ASISAPoint, EDescendPerformance> highValue, ASMass highWeight, ASMass wishedWeight)
        {
            return interpolate(lowValue.Value, lowWeight.In<Pound>(), highValue.Value, highWeight.In<Pound>(), wishedWeight.In<Pound>());
        }

        /// <summary>
        /// lowX, highX and wishedX may be levels or pound masses, and the helper treats them alike.
        /// Fuel is handled in pounds, time in minutes and distance in nautical miles, and each
        /// result is rebuilt in that unit.
        /// </summary>
        private EDescendPerformance interpolate(EDescendPerformance low, double lowX, EDescendPerformance high, double highX, double wishedX)
        {
            EDescendPerformance wished = new EDescendPerformance();
            wished.DescendFuel = ASMass.Create<Pound>(LinearInterpolation(wishedX, lowX, highX, low.DescendFuel.In<Pound>(), high.DescendFuel.In<Pound>()));
            wished.DescendTime = ASTime.Create<Minute>(LinearInterpolation(wishedX, lowX, highX, low.DescendTime.In<Minute>(), high.DescendTime.In<Minute>()));
            wished.DistanceCovered = ASLength.Create<NauticalMile>(LinearInterpolation(wishedX, lowX, highX, low.DistanceCovered.In<NauticalMile>(), high.DistanceCovered.In<NauticalMile>()));
            return wished;
        }

        /// <summary>
        /// Declared with new, not override, so calls through a base class reference reach the base
        /// method.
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
