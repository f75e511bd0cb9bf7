/*
 * Defines the route-resolution and route-entry lookup contract that ATCRouteResolverManager
 * implements. Four ResolveAtcRoute overloads differ only in whether the initial level is a number
 * or text and whether a SidStarInfo is supplied. The remaining members answer yes-or-no and list
 * queries about airways, waypoints, positions, SIDs and STARs, returning identifiers or connection
 * strings.
 */
using System.Collections.Generic;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;


namespace SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver
{
    public interface IATCRouteResolver
    {
        IATCRouteResolverResult ResolveAtcRoute(string departureAirportIdentifier, string destinationAirportIdentifier,
                                                       string atcRoute,
                                                       int initialFlightLevel);

        IATCRouteResolverResult ResolveAtcRoute(string departureAirportIdentifier, string destinationAirportIdentifier,
                                                       string atcRoute,
                                                       string initialFlightLevel);

        /// <summary>
        /// In the manager the number becomes F-prefixed level text, so 350 is passed on as "F350".
        /// </summary>
        IATCRouteResolverResult ResolveAtcRoute(string departureAirportIdentifier, string destinationAirportIdentifier,
                                                       string atcRoute,
                                                       int initialFlightLevel, SidStarInfo sidStarInfo);

        IATCRouteResolverResult ResolveAtcRoute(string departureAirportIdentifier, string destinationAirportIdentifier,
                                                       string atcRoute,
                                                       string initialFlightLevel, SidStarInfo sidStarInfo);
        IEnumerable<string> GetWaypointsOnAirway(string airwayIdentifier);
        bool IsAirway(string airwayIdentifier);
        IEnumerable<string> GetAirwaysWithWaypoint(string waypointIdentifier);
        bool IsWaypoint(string waypointIdentifier);
        bool IsPosition(string waypointIdentifier);
        /// <summary>
        /// The manager returns the final point of each SID path, keeping duplicates, one per path.
        /// </summary>
        IEnumerable<string> GetSidEndPoints(string sidIdentifier, string departureAirportIdentifier);
        IEnumerable<string> GetSidsStartingWith(string sidIdentifierStart, string departureAirportIdentifier);
        IEnumerable<string> GetStarsStartingAtPoint(string waypointIdentifier, string destinationAirportIdentifier);
        bool IsSID(string sidIdentifier, string departureAirportIdentifier);
        bool IsSTAR(string starIdentifier, string destinationAirportIdentifier);
        IEnumerable<string> GetWaypointsOnAirwayStartingWith(string airwayIdentifier, string waypointIdentifierStart);
        /// <summary>
        /// The manager returns "FROM AIRWAY TO" strings for each shared airway, or a single "FROM
        /// DCT TO" entry when none is shared.
        /// </summary>
        IEnumerable<string> GetPointToPointConnection(string fromWaypointIdentifier, string toWaypointIdentifier);
    }
}
