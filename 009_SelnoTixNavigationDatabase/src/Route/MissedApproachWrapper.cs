/*
 * Exposes the missed approach of an ESIDSTAR procedure for one runway and point, taking its length
 * and path from the procedure's missed approach data.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.NavigationDatabase.Route
{
    public class MissedApproachWrapper : SidStarWrapper, IMissedApproachWrapper
    {
        public MissedApproachWrapper(ESIDSTAR sidStar, IRunway runway, IPoint point) : base(sidStar, runway, point)
        {
        }

        public virtual ASLength Distance
        {
            get
            {
                foreach (ESIDSTARMultiPartPath path in SidStar.GetMissedApproachPaths(Runway))
                {
                    // Uses the first missed approach path whose last point matches the enroute
                    // point by identifier, and measures it unrounded.
                    if (path.LastPoint().Identifier == EnroutePoint.Identifier)
                    {
                        bool roundDistance = false;
                        return SidStar.CalculateLength(path, Runway, roundDistance);
                    }
                }
                // If no path ends at that point, falls back to the procedure's distance from
                // runway to point.
                return SidStar.Distance(Runway, EnroutePoint);
            }
        }

        public override ESIDSTARMultiPartPath Path
        {
            get
            {
                // Builds a new single-part path on every read.
                ESIDSTARMultiPartPath pathDescription = new ESIDSTARMultiPartPath();
                pathDescription.AddPath(SidStar.GetSpecificMissedApproachPath(Runway, EnroutePoint));
                return pathDescription;
            }
        }
    }
}
