using System;

namespace SelnoTix.Utility.AtcRouteResolver
{
    /// <summary>
    /// AtcProfileCheckerHelper
    /// </summary>
    internal static class AtcProfileCheckerHelper
    {
        /// <summary>
        /// Climb and descent rates are in feet per minute; dividing by speed in NM per minute and
        /// by 100 turns them into flight levels per nautical mile.
        /// </summary>
        private const double fastClimbRateFtPerMin = 4500.0;
        private const double slowClimbRateFtPerMin = 250.0;
        private const double fastDescentRateFtPerMin = 3000.0;
        private const double slowDescentRateFtPerMin = 500.0;
        /// <summary>
        /// Allowance in flight levels (1200 ft) by which a level may miss a limit and still be
        /// accepted.
        /// </summary>
        private const short altitudeChangeTolerance = 12;

        /// <summary>
        /// Gets the transition information.
        /// </summary>
        /// <param name="lastFL">The last flight level.</param>
        /// <param name="prevDistance">The distance until the last flight level.</param>
        /// <param name="currFL">The current flight level.</param>
        /// <param name="currDistance">The current distance.</param>
        /// <param name="remainingDistance">The remaining distance.</param>
        /// <param name="currLowerLimit">The current lower flight level limit.</param>
        /// <param name="currUpperLimit">The current upper flight level limit.</param>
        public static ProfileTransitionInfo GetTransitionInfo(int lastFL, double prevDistance, int currFL, double currDistance, double remainingDistance, int currLowerLimit, int currUpperLimit)
        {
            // a result that is acceptable by default
            var res = new ProfileTransitionInfo()
            {
                IsPossible = true,
                AchievedFL = currFL,
            };

            // current flight level together with its mandatory altitude restriction is acceptable
            if (IsWithinLimits(currFL, currLowerLimit, currUpperLimit))
                return res;

            // current flight level could be acceptable providing certain allowance
            if (IsWithinLimits(currFL, currLowerLimit - altitudeChangeTolerance, currUpperLimit + altitudeChangeTolerance))
                return res;

            // the aircraft will be able to achieve a certain flight level change by departing the previous waypoint or airport
            double aircraftSpeedNMPerMin = GetAircraftSpeedNMPerMin(lastFL, currFL);
            // At 5 NM per minute, 4500 / 5 / 100 gives 9 flight levels per NM of fast climb.
            double multFastClimb = fastClimbRateFtPerMin / aircraftSpeedNMPerMin / 100.0;
            // Realistic climb is the mean of slow and fast: (0.5 + 9) / 2 = 4.75 flight levels per
            // NM.
            double multRealisticClimb = (slowClimbRateFtPerMin / aircraftSpeedNMPerMin / 100.0 + multFastClimb) / 2.0;

            // At 5 NM per minute, 3000 / 5 / 100 gives 6 flight levels per NM of fast descent.
            double multFastDescent = fastDescentRateFtPerMin / aircraftSpeedNMPerMin / 100.0;
            // Realistic descent is (1 + 6) / 2 = 3.5 flight levels per NM.
            double multRealisticDescent = (slowDescentRateFtPerMin / aircraftSpeedNMPerMin / 100.0 + multFastDescent) / 2.0;

            // flight level change is within tolerance
            if (Math.Abs(currFL - lastFL) <= altitudeChangeTolerance)
            {
                // aircraft gets revered to aerodrome's altitude (1/2 minute allowance)
                double minutesToReachEnd = currFL / multRealisticDescent;
                // Half of the current leg is taken off the remaining distance before comparing;
                // with currFL 350 the threshold is 350 / 3.5 = 100.
                if (remainingDistance - currDistance / 2.0 <= minutesToReachEnd)
                    return res;

                res.IsPossible = false;
                return res;
            }

            // Up to a quarter of the previous leg, capped at 3 NM, is credited to the climb or
            // descent; prevDistance 20 and currDistance 10 give 5 + 10 = 15 NM.
            double availableDistance = Math.Min(prevDistance / 4.0, 3.0) + currDistance;

            if (currFL > lastFL)
            {
                // The achieved level is capped at the upper limit; 15 NM from FL100 gives 100 +
                // ceil(15 * 4.75) = 172.
                res.AchievedFL = Math.Min(lastFL + (int)Math.Ceiling(availableDistance * multRealisticClimb), currUpperLimit);

                // current value is OK
                if (IsWithinLimits(lastFL, currLowerLimit, currUpperLimit))
                    return res;

                // current value is lower than minimum and aircraft is climbing, see if the aircraft will be on time
                if (lastFL < currLowerLimit)
                {
                    // A fast climb is checked only when the realistic one has not reached the
                    // lower limit; the tolerance is applied again here.
                    var flDiffFastClimb = (int)Math.Ceiling(availableDistance * multFastClimb);
                    if (lastFL + flDiffFastClimb >= currLowerLimit - altitudeChangeTolerance)
                        return res;
                }
            }
            else if (currFL < lastFL)
            {
                // The achieved level is floored at the lower limit, mirroring the climb branch.
                res.AchievedFL = Math.Max(lastFL - (int)Math.Ceiling(availableDistance * multRealisticDescent), currLowerLimit);

                // current value is OK
                if (IsWithinLimits(lastFL, currLowerLimit, currUpperLimit))
                    return res;

                // current value is higher than maximum and aircraft is descending, see if the aircraft will be on time
                if (lastFL > currUpperLimit)
                {
                    var flDiffFastDescent = (int)Math.Ceiling(availableDistance * multFastDescent);
                    if (lastFL - flDiffFastDescent <= currUpperLimit + altitudeChangeTolerance)
                        return res;
                }
            }

            // no suitable flight level could be acheived (within tolerance; condition limit included)
            res.IsPossible = false;
            return res;
        }

        /// <summary>
        /// Both limits are inclusive.
        /// </summary>
        private static bool IsWithinLimits(int fl, int lowerLimit, int upperLimit) => fl >= lowerLimit && fl <= upperLimit;

        /// <summary>
        /// Gets the aircraft speed in nautical miles per minute. The aircraft is not included in the search, so always returns 5NM per minute (300 KTS)
        /// </summary>
        private static double GetAircraftSpeedNMPerMin(int prevFL, int currFL) => 5;
    }
}
