/*
 * Holds climb figures keyed first by aircraft weight and then by ISA point, and derives figures
 * for a level or weight that lies between two stored entries. Each PerformInterpolation override
 * builds a new EAircaftClimbPerformance from two entries. It reads fuel in pounds, time in minutes
 * and distance in nautical miles, passes those numbers to LinearInterpolation, and wraps the
 * results back in unit types. The GetPerformanceData methods forward to the base class but return
 * the climb interface.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.ASUnits.Length;

using System.Collections.Generic;

namespace SelnoTix.Domain.Aircraft
{
	public class EAircraftClimbProfile : EAircraftPerformanceProfile<EAircaftClimbPerformance>, IEAircraftClimbProfile
	{
		public EAircraftClimbProfile() {}
		
		public EAircraftClimbProfile(Dictionary<ASMass, Dictionary<ASISAPoint, EAircaftClimbPerformance>> data) : base(data){}

        /// <summary>
        /// Only FlightLevel.Level is read from each key; the temperature deviation of the ISA
        /// points is not used in this blend.
        /// </summary>
        protected override EAircaftClimbPerformance PerformInterpolation(KeyValuePair<ASISAPoint, EAircaftClimbPerformance> lowValue, KeyValuePair<ASISAPoint, EAircaftClimbPerformance> highValue, ASISAPoint wishedPoint)
        {
            int levelLow = lowValue.Key.FlightLevel.Level;
            int levelHigh = highValue.Key.FlightLevel.Level;
			// Both ends are read in one fixed unit so the numbers given to LinearInterpolation are
			// comparable, and the result is rebuilt in that same unit.
			double lowFuel = lowValue.Value.ClimbFuel.In<Pound>();
			double highFuel = highValue.Value.ClimbFuel.In<Pound>();
			
			int wishedLevel = wishedPoint.FlightLevel.Level;
            EAircaftClimbPerformance wishedClimbPerformance = new EAircaftClimbPerformance();

            wishedClimbPerformance.ClimbFuel = ASMass.Create<Pound>(LinearInterpolation(wishedLevel, levelLow, levelHigh, lowFuel, highFuel));

			
			double lowTime = lowValue.Value.ClimbTime.In<Minute>();
			double highTime = highValue.Value.ClimbTime.In<Minute>();
			
			wishedClimbPerformance.ClimbTime = ASTime.Create<Minute>(LinearInterpolation(wishedLevel, levelLow, levelHigh, lowTime, highTime));
			
			double lowLength = lowValue.Value.DistanceCovered.In<NauticalMile>();
			double highLength = highValue.Value.DistanceCovered.In<NauticalMile>();
			
			wishedClimbPerformance.DistanceCovered = ASLength.Create<NauticalMile>(LinearInterpolation(wishedLevel, levelLow, levelHigh, lowLength, highLength));
            
			return wishedClimbPerformance;
        }

        /// <summary>
        /// Blends the same three quantities as the level overload, but the x axis is aircraft mass
        /// in pounds; the ISA keys of lowValue and highValue are not read.
        /// </summary>
        protected override EAircaftClimbPerformance PerformInterpolation(KeyValuePair<ASISAPoint, EAircaftClimbPerformance> lowValue, ASMass lowWeight, KeyValuePair<ASISAPoint, EAircaftClimbPerformance> highValue, ASMass highWeight, ASMass wishedWeight)
        {
            double lowMass = lowWeight.In<Pound>();
            double highMass = highWeight.In<Pound>();
            double wishedMass = wishedWeight.In<Pound>();

            double lowFuel = lowValue.Value.ClimbFuel.In<Pound>();
            double highFuel = highValue.Value.ClimbFuel.In<Pound>();

            EAircaftClimbPerformance wishedClimbPerformance = new EAircaftClimbPerformance();

            wishedClimbPerformance.ClimbFuel = ASMass.Create<Pound>(LinearInterpolation(wishedMass, lowMass, highMass, lowFuel, highFuel));


            double lowTime = lowValue.Value.ClimbTime.In<Minute>();
            double highTime = highValue.Value.ClimbTime.In<Minute>();

            wishedClimbPerformance.ClimbTime = ASTime.Create<Minute>(LinearInterpolation(wishedMass, lowMass, highMass, lowTime, highTime));

            double lowLength = lowValue.Value.DistanceCovered.In<NauticalMile>();
            double highLength = highValue.Value.DistanceCovered.In<NauticalMile>();

            wishedClimbPerformance.DistanceCovered = ASLength.Create<NauticalMile>(LinearInterpolation(wishedMass, lowMass, highMass, lowLength, highLength));

            return wishedClimbPerformance;
        }

		
		/// <summary>
		/// Declared with new rather than override, so a caller holding this object through the base
		/// class type reaches the base method and its return type, not this interface.
		/// </summary>
		public new IEAircaftClimbPerformance GetPerformanceData(ASISAPoint point)
		{
			return base.GetPerformanceData(point);
		}
		
		public new IEAircaftClimbPerformance GetPerformanceData(ASMass weight, ASISAPoint point)
		{
			return base.GetPerformanceData(weight, point);
		}
	}
}
