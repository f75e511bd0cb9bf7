/*
 * Declares the lookups that route parsing relies on. These include tests that sort a route token
 * into SID, STAR, airway, waypoint or user-defined waypoint, and fetches that return airports,
 * points, airways and SID/STAR paths.
 */
using SelnoTix.Geography.Calculations;
using System.Collections.Generic;

namespace SelnoTix.Utility.ATCRoute
{
    public interface INavLookupService
    {
        IATCRoutePoint GetAirport(string airport);
        bool IsSID(string atcRouteElement, string dep);
        bool IsSTAR(string atcRouteElement, string dest);
        bool IsAirway(string atcRouteElement);
        bool IsWaypoint(string atcRouteElement);
        bool IsUserDefinedWaypoint(string atcRouteElement);
        IEnumerable<IATCRoutePoint> GetUserDefinedWaypoint(string atcRouteElement);
        IEnumerable<IATCRoutePoint> GetNavPoint(string atcRouteElement);
        IEnumerable<IAirway> GetAirway(string atcRouteElement);
        /// <summary>
        /// The procedure fetches take a neighbouring route element and an airport, and the runway
        /// argument defaults to an empty string.
        /// </summary>
        IEnumerable<IPath> GetSid(string sid, string next, string dep, string rw = "");
        IEnumerable<IPath> GetStar(string star, string prev, string dest, string rw = "");
    }
}
