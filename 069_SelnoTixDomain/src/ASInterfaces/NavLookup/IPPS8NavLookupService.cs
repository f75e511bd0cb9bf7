/*
 * Declares a navigation lookup over ATC route elements. It classifies an element as SID, STAR,
 * airway or waypoint, resolves it into route points or paths, checks validity for a departure
 * time, and lists all airways, SIDs or STARs.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.NavLookup
{
    public interface IPPS8NavLookupService
    {
        IATCRoutePoint GetAirport(string airport);
        bool IsSID(string atcRouteElement, string dep);
        bool IsSTAR(string atcRouteElement, string dest);
        bool IsAirway(string atcRouteElement);
        bool IsWaypoint(string atcRouteElement);
        bool IsUserDefinedWaypoint(string atcRouteElement);
        IEnumerable<IATCRoutePoint> GetUserDefinedWaypoint(string atcRouteElement);
        IEnumerable<IATCRoutePoint> GetNavPoint(string atcRouteElement);
        /// <summary>
        /// The runway argument rw is optional, so callers may leave it out. GetStar below has the
        /// same argument.
        /// </summary>
        IEnumerable<IPath> GetSid(string sid, string next, string dep, string rw = "");
        IEnumerable<IPath> GetStar(string star, string prev, string dest, string rw = "");
        bool IsValid(DateTime departureTime);
        /// <summary>
        /// Maps each string key to a list, so one key can hold several airways.
        /// </summary>
        Dictionary<string, List<IAirway>> GetAllAirways();
        Dictionary<string, List<IPath>> GetAllStars(string destinationAirportIdentifier);
        Dictionary<string, List<IPath>> GetAllSids(string departureAirportIdentifier);
    }
}
