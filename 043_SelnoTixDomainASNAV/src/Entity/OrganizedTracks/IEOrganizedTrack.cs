/*
 * Declares an organized track as settable parts: an identifier holding its name, the full
 * definition text, and a route with its text and point collection. It also holds level
 * definitions, each with a name, text and numeric levels, and connecting route definitions kept as
 * text.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// One organized track: its letter, route, flight levels and connecting routes.
    /// </summary>
    public interface IEOrganizedTrack
    {
        IEOrganizedTrackIdentifier Identifier { get; set; }
        string TrackDefinition { get; set; }
        IEOrganizedTrackRoute Route { get; set; }
        List<IEOrganizedTrackLevelDefinition> LevelDefinitions { get; set; }
        List<IEOrganizedTrackConnectingRouteDefinition> ConnectingRouteDefinitions { get; set; }
    }

    public interface IEOrganizedTrackIdentifier
    {
        string Name { get; set; }
    }

    public interface IEOrganizedTrackRoute
    {
        string Definition { get; set; }
        IEOrganizedTrackRoutePointCollection RoutePointCollection { get; set; }
    }

    public interface IEOrganizedTrackLevelDefinition
    {
        string Name { get; set; }
        string Definition { get; set; }
        /// <summary>
        /// MNATTrackParserBase fills this with the all-digit tokens of Definition, so a token such
        /// as "NIL" is left out.
        /// </summary>
        List<int> Levels { get; set; }
    }

    public interface IEOrganizedTrackConnectingRouteDefinition
    {
        string Definition { get; set; }
    }
}
