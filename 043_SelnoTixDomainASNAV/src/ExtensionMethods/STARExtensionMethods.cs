/*
 * Does the same search as the SID version, but for arrivals. Over every runway connection of a
 * STAR, it finds the complete path whose first point lies farthest from the runway. The winner is
 * returned as an ELongestSTAR holding the STAR, the runway and that start point.
 */
using SelnoTix.Domain.ASNAV.Entity.AirportProcedure.Arrival;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASNAV.ExtensionMethods
{
    /// <summary>
    /// Class containing extension methods for STAR entities
    /// </summary>
    public static class STARExtensionMethods
    {
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(STARExtensionMethods));


        /// <summary>
        /// Get the longest path for the STAR. In the case of multiple transitions the longest start point for the STAR
        /// </summary>
        /// <param name="star">STAR</param>
        /// <returns>Longest STAR</returns>
        public static ELongestSTAR GetLongestSTAR(this ESIDSTAR star)
        {
            // Rejects anything that is not a STAR by throwing before any path is read.
            if (star.SimpleType != ESIDSTAR.SIDOrSTAR.STAR)
            {
                throw new System.Exception("Invalid type. You can only use this method for objects of type STAR");
            }

            ASLength currentDistance = null;
            ASLength longestDistance = null;
            ELongestSTAR longestSTAR = null;
            foreach (var runway in star.RunwayConnections)
            {
                foreach (var path in star.GetCompletePaths(runway))
                {
                    if (path.Any())
                    {
                        // The path's first point, not its last, is the one measured against the
                        // runway.
                        var startPoint = path.FirstPoint();
                        currentDistance = star.Distance(runway, startPoint);
                        // The first measured path is always taken, and a later one replaces it
                        // only when strictly longer. For 40, then 25, then 40, the first 40 is
                        // kept.
                        if (longestDistance == null || currentDistance > longestDistance)
                        {
                            longestSTAR = new ELongestSTAR(star, runway, startPoint);
                            longestDistance = currentDistance;
                        }
                    }
                    else
                    {
                        // An empty path is skipped after an info log entry and never becomes the
                        // result.
                        s_Log.InfoFormat("A path for the STAR: {0}-{1} runway: {2} contains no points - possible due to a data error", star.Airport.Identifier, star.Identifier, runway.Identifier);
                    }
                }
            }
            // Null if no runway connection produced a path with points.
            return longestSTAR;
        }
    }
}
