using System;
using System.Collections.Generic;
using SelnoTix.Utility.AutoFastrouting.Model.Interface;

namespace SelnoTix.Utility.AutoFastrouting.Model
{
    /// <summary>
    /// A route-generation request as a service hands it in: the airports (from NAV2 or user-defined), the
    /// flight level, the aircraft, the points to route from, to, via or around, the FIRs to avoid, and the
    /// rules and limits of the search. AutorouteConverter turns it into the engine's start data.
    /// </summary>
    public class RouteGenerationInput
    {
        public string DepartureAirportIcao { get; set; }
        public bool IsDepartureAirportUserDefined { get; set; }
        public UserAirport UserDefinedDepartureAirport { get; set; }
        public string DestinationAirportIcao { get; set; }
        public bool IsDestinationAirportUserDefined { get; set; }
        public UserAirport UserDefinedDestinationAirport { get; set; }
        public DateTime DepartureTime { get; set; }
        public int? Flightlevel { get; set; }
        public DistanceCalculationMethod DistanceCalculationMethod { get; set; }
        public Aircraft Aircraft { get; set; }
        public bool ShouldWeekendRoutesBeUsed { get; set; }
        public bool ShouldPublishedTracksBeUsed { get; set; }
        public bool ShouldLowerAirwaysBeUsedNearDestinationAirport { get; set; }
        public bool ShouldCDR2AirwaysBeConsideredAsClosed { get; set; }
        public double MaxRouteDistanceFactor { get; set; }
        public double MaxSegmentCourseDifference { get; set; }
        public double AutorouteStarArrivalDistance { get; set; }
        public double AutorouteArrivalDistance { get; set; }
        public List<Point> ViaList { get; set; }
        public List<Point> NotViaList { get; set; }
        public List<FIR> AvoidFIRList { get; set; }
        public Point FromPoint { get; set; }
        public Point ToPoint { get; set; }
        public Point EndPoint { get; set; }
        public bool AllowReturningPseudoWaypoints { get; set; }
        public bool ForceUsingOTS { get; set; }
        public List<IStartRouteItem> StartRouteItems { get; set; }
    }

    /// <summary>How leg distances are measured: the true distance, or mixed with the winds.</summary>
    public enum DistanceCalculationMethod
    {
        Mixed,
        TrueDistance
    }

    public class Aircraft
    {
        public string AircraftType { get; set; }
        public int CruiseSpeed { get; set; }
    }

    public class FIR
    {
        public string Identifier { get; set; }
    }

    /// <summary>An airport the user defined, not in the navigation data.</summary>
    public class UserAirport
    {
        public string Identifier { get; set; }
        public Position Position { get; set; }
        public int Variation { get; set; }
        public double LongestRunwayLength { get; set; }
        public string Iata { get; set; }
    }

    /// <summary>A route point of a request: a NAV2 point by identifier (and id), or a user-defined point.</summary>
    public class Point
    {
        public int PointId { get; set; }
        public string PointIdentifier { get; set; }
        public string PointFIRIdentifier { get; set; }
        public Position PointPosition { get; set; }
        public string Name { get; set; }
        public bool IsUserDefined { get; set; }
    }

    public class Position
    {
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }
}
