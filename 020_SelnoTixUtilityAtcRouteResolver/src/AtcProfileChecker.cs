/*
 * Walks the interior points of a route, carrying the most recent altitude forward. For each point
 * with a known target level, it queries AtcProfileCheckerHelper.GetTransitionInfo with the current
 * and next levels, the leg distances, the remaining distance and the point's limits. The list is
 * returned as passed in.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Utility.AtcRouteResolver
{
    class AtcProfileChecker : IAtcProfileChecker
    {
        public AtcProfileChecker()
        { }

        /// <summary>
        /// Fewer than three points skip the loop. The first point's altitude seeds the starting
        /// level, and a point with no altitude inherits the previous one. A VFR starting level is
        /// replaced by the next known level before the check.
        /// </summary>
        public IList<RoutePoint> CheckProfile(IList<RoutePoint> routePoints)
        {
            double fullDistance = routePoints.Sum(rp => rp.DistanceFromPreviousPoint);
            double traversedDistance = 0;
            string profileStr = string.Empty;
            int flProfile = 0;

            for (int i = 1; i < routePoints.Count - 1; ++i)
            {
                RoutePoint prev = routePoints[i - 1];
                if (i == 1)
                {
                    profileStr = prev.Altitude;
                    flProfile = AtcUtils.AltitudeToFL(profileStr);
                }
                RoutePoint curr = routePoints[i];
                RoutePoint next = routePoints[i + 1];

                // The remaining distance passed on is fullDistance minus the distance up to curr.
                // For example, legs of 0, 10, 20 and 30 give 50 remaining at the second point.
                traversedDistance += curr.DistanceFromPreviousPoint;

                string nextProfileStr = profileStr;
                if (IsProfileAvailable(curr.Altitude) || IsVfrProfile(curr.Altitude))
                {
                    nextProfileStr = curr.Altitude;
                }
                int nextFlProfile = AtcUtils.AltitudeToFL(nextProfileStr);

                if (IsProfileAvailable(nextProfileStr))
                {
                    if(IsVfrProfile(profileStr))
                    {
                        //VFR can be anything, but has to be achieved when a waypoint is reached
                        flProfile = nextFlProfile;
                    }
                    _ = AtcProfileCheckerHelper.GetTransitionInfo(flProfile, curr.DistanceFromPreviousPoint, nextFlProfile, next.DistanceFromPreviousPoint, fullDistance - traversedDistance, curr.LowerLimit, curr.UpperLimit).IsPossible;
                }

                profileStr = nextProfileStr;
                flProfile = nextFlProfile;
            }
            return routePoints;
        }

        /// <summary>
        /// Returns true for any non-empty altitude other than the exact text VFR; the comparison is
        /// case-sensitive.
        /// </summary>
        private bool IsProfileAvailable(string altitude)
        {
            if (!string.IsNullOrEmpty(altitude) && !IsVfrProfile(altitude))
            {
                return true;
            }
            return false;
        }

        private bool IsVfrProfile(string altitude)
        {
            if (altitude == "VFR")
            {
                return true;
            }
            return false;
        }

        private bool IsSpeedAvailable (string speed)
        {
            if (!string.IsNullOrEmpty(speed))
            {
                return true;
            }
            return false;
        }

    }
}
