/*
 * Stores a descent's flight level, duration and distance, and derives two rates by dividing the
 * level by the duration in minutes or the distance in nautical miles.
 */
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class AircraftDescentRate
    {
        public ASFeetFlightLevel Flightlevel { get; }
        public ASTime DescendTime { get; }
        public ASLength DistanceCovered { get; }

        /// <summary>
        /// Arguments are stored without null checks; the rate properties handle nulls.
        /// </summary>
        public AircraftDescentRate(ASFeetFlightLevel flightlevel, ASTime descendTime, ASLength distanceCovered)
        {
            Flightlevel = flightlevel;
            DescendTime = descendTime;
            DistanceCovered = distanceCovered;
        }

        // Descent rate in fpm
        public double DescentRateFeetPerMinute
        {
            get
            {
                // Returning NaN avoids dividing by zero and marks the rate as undefined. For
                // example, a Level of 10000 over 20 minutes gives 500.
                if (Flightlevel == null || DescendTime == null || DescendTime.IsZero())
                {
                    return double.NaN;
                }

                return Flightlevel.Level / DescendTime.In(new Minute(), -1);
            }
        }

        // Descent rate in fpnm
        public double DescentRateFeetPerNM
        {
            get
            {
                // Same guard as the time-based rate. For example, a Level of 6000 over 20 nautical
                // miles gives 300.
                if (Flightlevel == null || DistanceCovered == null || DistanceCovered.IsZero())
                {
                    return double.NaN;
                }

                return Flightlevel.Level / DistanceCovered.In(new NauticalMile(), -1);
            }
        }
    }
}
