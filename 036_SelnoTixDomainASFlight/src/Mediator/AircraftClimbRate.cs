/*
 * Holds one climb data point (level reached, time taken, distance flown) and derives a per-minute
 * and a per-nautical-mile rate from it. It returns NaN instead of dividing when an input is
 * missing or zero.
 */
using System;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class AircraftClimbRate
    {
        public ASFeetFlightLevel Flightlevel { get; }
        public ASTime ClimbTime { get; }
        public ASLength DistanceCovered { get; }

        public AircraftClimbRate(ASFeetFlightLevel flightlevel, ASTime climbTime, ASLength distanceCovered)
        {
            this.Flightlevel = flightlevel;
            this.ClimbTime = climbTime;
            this.DistanceCovered = distanceCovered;
        }
        
        public double ClimbRateFeetPerMinute
        {
            get
            {
                if (Flightlevel == null || ClimbTime == null || ClimbTime.IsZero())
                {
                    return Double.NaN;
                }

                // Divides the level by the time in minutes; e.g. level 10000 over 20 minutes gives
                // 500.
                return Flightlevel.Level / ClimbTime.In(new Minute(), -1);
            }
        }
        
        public double ClimbRateFeetPerNM
        {
            get
            {
                if (Flightlevel == null || DistanceCovered == null || DistanceCovered.IsZero())
                {
                    return Double.NaN;
                }

                // Same pattern per nautical mile: level 10000 over 50 NM gives 200.
                return Flightlevel.Level / DistanceCovered.In(new NauticalMile(), -1);
            }
        }
    }
}
