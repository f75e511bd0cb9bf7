/*
 * Searches every runway connection of a SID for the complete path whose end point lies farthest
 * from its runway. The winner is returned as an ELongestSID holding the SID, the runway and that
 * end point.
 */
using SelnoTix.Domain.ASNAV.Entity.AirportProcedure.Departure;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASNAV.ExtensionMethods
{
    /// <summary>
    /// Class containing extension methods for SID entities
    /// </summary>
    public static class SIDExtensionMethods
    {
        /// <summary>
        /// Shared by all calls and used only to log paths that have no points.
        /// </summary>
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(SIDExtensionMethods));


        /// <summary>
        /// Get the longest path for the SID. In the case of multiple transitions the longest end point for the SID
        /// </summary>
        /// <param name="sid">SID</param>
        /// <returns>Longest SID</returns>
        public static ELongestSID GetLongestSID(this ESIDSTAR sid)
        {
            // Only SIDs are accepted; anything else throws before any path is read.
            if (sid.SimpleType != ESIDSTAR.SIDOrSTAR.SID)
            {
                throw new System.Exception("Invalid type. You can only use this method for objects of type SID");
            }
            ASLength currentDistance = null;
            ASLength longestDistance = null;
            ELongestSID longestSID = null;
            foreach (var runway in sid.RunwayConnections)
            {
                foreach (var path in sid.GetCompletePaths(runway))
                {
                    if (path.Any())
                    {
                        var endPoint = path.LastPoint();
                        currentDistance = sid.Distance(runway, endPoint);
                        // The first measured path is always taken, and after that only a strictly
                        // greater distance replaces it. For ends at 12, 30 and 30, the first 30 is
                        // kept.
                        if (longestDistance == null || currentDistance > longestDistance)
                        {
                            longestSID = new ELongestSID(sid, runway, endPoint);
                            longestDistance = currentDistance;
                        }
                    }
                    else
                    {
                        s_Log.InfoFormat("A path for the SID: {0}-{1} runway: {2} contains no points - possible due to a data error", sid.Airport.Identifier, sid.Identifier, runway.Identifier);
                    }
                }
            }
            // Null when there are no runway connections or every path is empty.
            return longestSID;
        }
}
}
