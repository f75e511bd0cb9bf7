/*
 * Pairs each complete path of a SID or STAR for one runway with the point where it meets the
 * enroute structure. For a SID that point is the path's last point; for a STAR it is the first.
 * Paths without points are dropped, so every wrapper in the list has at least one point.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace NavDatabaseViewer
{
    public class SIDSTARUIWrapper
    {
        public string EnrouteTransitionPointIdentifier
        {
            get {
                // Returns an empty string, never null, when no transition point is set.
                if (EnrouteTransitionPoint != null)
                {
                    return EnrouteTransitionPoint.Identifier;
                }

                return string.Empty;
            }
        }

        public ESIDSTARMultiPartPath Path { get; set; }
        public IPoint EnrouteTransitionPoint { get; set; }

        internal static List<SIDSTARUIWrapper> GetSidStarUIWrapperList(ESIDSTAR airportProcedure, IRunway runwayConnection, bool shouldShowMissedApproach)
        {
            var list = new List<SIDSTARUIWrapper>();

            // Without a procedure or a runway, an empty list is returned rather than null.
            if (airportProcedure == null || runwayConnection == null)
            {
                return list;
            }

            // shouldShowMissedApproach is passed straight through and decides whether
            // missed-approach legs are part of the paths.
            var paths = airportProcedure.GetCompletePaths(runwayConnection, shouldShowMissedApproach);
            foreach (var path in paths)
            {
                SIDSTARUIWrapper wrapper = new SIDSTARUIWrapper()
                {
                    Path = path,
                };

                // A path with no points has no transition point and is left out of the list.
                if (path.Points.Count > 0)
                {
                    if (airportProcedure.SimpleType == ESIDSTAR.SIDOrSTAR.SID)
                    {
                        wrapper.EnrouteTransitionPoint = path.LastPoint();
                    }
                    else
                    {
                        wrapper.EnrouteTransitionPoint = path.FirstPoint();
                    }
                    list.Add(wrapper);
                }
            }

            return list;
        }
    }
}
