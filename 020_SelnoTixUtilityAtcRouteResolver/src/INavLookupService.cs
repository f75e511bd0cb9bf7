/*
 * The lookup service the resolver depends on for navigation data. It supplies airports, classifies
 * a route element as SID, STAR, airway, waypoint or user-defined waypoint, and retrieves points,
 * airways and candidate SID or STAR paths.
 */
using System.Collections.Generic;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup;

namespace SelnoTix.Utility.AtcRouteResolver
{
    public interface INavLookupService
    {
        RoutePoint GetAirport(string airport);
        bool IsSID(string atcRouteElement, string dep);
        bool IsSTAR(string atcRouteElement, string dest);
        bool IsAirway(string atcRouteElement);
        bool IsWaypoint(string atcRouteElement);
        bool IsUserDefinedWaypoint(string atcRouteElement);
        IEnumerable<RoutePoint> GetUserDefinedWaypoint(string atcRouteElement);
        IEnumerable<RoutePoint> GetNavPoint(string atcRouteElement);
        Airway GetAirway(string atcRouteElement);
        /// <summary>
        /// GetSid and GetStar also take the neighbouring route element. The runway defaults to an
        /// empty string when omitted, and each call returns a sequence of candidate paths.
        /// </summary>
        IEnumerable<IPath> GetSid(string sid, string next, string dep, string rw = "");
        IEnumerable<IPath> GetStar(string star, string prev, string dest, string rw = "");
    }
}
