/*
 * Describes one chosen procedure: its identifiers, the airport, runway and enroute point it links,
 * its multi-part path, and distance and path queries over that path. Only Guid, AdditionalDistance
 * and IsLastPartManualTermination have setters; everything else is read-only through this
 * interface.
 */
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// A SID, STAR or approach chosen for one runway and one enroute point, with its path and
    /// distances.
    /// </summary>
    public interface ISidStarWrapper
    {
        Guid Guid { get; set; }
        ASLength Distance { get; }
        string Identifier { get; }
        string Arinc424Identifier { get; }
        string RunwayIdentifier { get; }
        string EnroutePointIdentifier { get; }
        string AirportIdentifier { get; }
        IAirport Airport { get; }
        IRunway Runway { get; }
        IPoint EnroutePoint { get; }
        ByATCType ATCOnly { get; }
        ESIDSTARMultiPartPath Path { get; }
        /// <summary>
        /// There are two type views from ESIDSTAR's nested enums: SimpleType uses SIDOrSTAR and
        /// Type uses the finer SIDSTARType.
        /// </summary>
        ESIDSTAR.SIDOrSTAR SimpleType { get; }
        ESIDSTAR.SIDSTARType Type { get; }
        ApproachCategory ApproachCategory { get; }
        /// <summary>
        /// Unlike Distance, this is a nullable double rather than an ASLength, so null can stand
        /// for no value set.
        /// </summary>
        double? AdditionalDistance { get; set; }
        bool IsLastPartManualTermination { get; set; }
        ASLength DistanceToApproachFix();
        ASLength DistanceToApproachFix(IPoint approachPoint);
        ASLength GetIntermediateDistance(IPoint intermediatePoint);
        bool IsStarConnectedToApproach(ISidStarWrapper approach);
        ASLength CalculateNonConnectedStarApproachDistance(ISidStarWrapper approach);
        bool HasPartsStartingAt(string pointIdentifier);
        bool HasPartsEndingAt(string pointIdentifier);
        bool IsFirstPartApproachTransition();
        IEnumerable<ESIDSTARMultiPartPath> GetCompletePathsFromPartsStartingAt(string pointIdentifier);
        IEnumerable<ESIDSTARMultiPartPath> GetCompletePathsWithoutEnrouteTransitions(string runwayIdentifier);
    }
}
