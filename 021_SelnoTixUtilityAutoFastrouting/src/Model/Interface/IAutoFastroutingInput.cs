using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Utility.AutoFastrouting.Model.Interface
{
    /// <summary>
    /// A route-generation request as the auto-route generator takes it: the NAV2 database, the airports,
    /// the points to route via or around, the user's waypoints and tracks, and the search limits.
    /// </summary>
    public interface IAutoFastroutingInput
    {
        string NavDataConnectionString { get; }
        string AccountIdentifier { get; }
        string DepartureAirportIcaoIdentifier { get; }
        double DepartureAirportLatitude { get; }
        double DepartureAirportLongitude { get; }
        string DestinationAirportIcaoIdentifier { get; }
        double DestinationAirportLatitude { get; }
        double DestinationAirportLongitude { get; }
        DateTime DepartureTime { get; }
        CalculationMethod CalculationMethod { get; }
        int AircraftCruiseSpeed { get; }
        string AircraftType { get; }
        bool DrawWeekendRoutes { get; }
        bool LoadNAT { get; }
        List<IAutoFastroutingPoint> ViaList { get; }
        List<IAutoFastroutingPoint> NotViaList { get; }
        string AvoidFIR { get; }
        double MaxRouteDistanceFactor { get; }
        int MaxCourseDiff { get; }
        int StarArrivalRange { get; }
        int ArrivalRange { get; }
        int FromPointId { get; }
        bool AllowReturningPseudoWaypoints { get; }
        bool AllowUsingLowerAirwaysNearDestination { get; }
        bool ForceUsingOTS { get; }
        string WXDirectoryPath { get; }
        string MetDirectoryPath { get; }
        List<IUserWaypoint> UserWaypoints { get; }
        List<IProcedureIdentifier> NoUseSids { get; }
        List<IProcedureIdentifier> NoUseStars { get; }
        IEnumerable<IAutoFastroutingSRSData> PacotsData { get; }
    }

    /// <summary>A via or not-via point: a NAV2 point by id, or a user-defined point by its own values.</summary>
    public interface IAutoFastroutingPoint
    {
        int PointId { get; }
        bool IsPointUserDefined { get; }
        string Identifier { get; }
        string Name { get; }
        string FIR { get; }
        double Latitude { get; }
        double Longitude { get; }
    }

    /// <summary>A track (PACOTS) or connecting route handed to the generator as SRS data.</summary>
    public interface IAutoFastroutingSRSData
    {
        int SRSId { get; }
        string Identifier { get; }
        bool IsOTSTrack { get; }
        IEnumerable<IAutoFastroutingSRSPoint> Points { get; }
    }

    /// <summary>A point of a track: the NAV2 point id and its place in the track.</summary>
    public interface IAutoFastroutingSRSPoint
    {
        int PointId { get; }
        string Identifier { get; }
        int Number { get; }
    }

    /// <summary>A SID or STAR the route must not use.</summary>
    public interface IProcedureIdentifier
    {
        string AirportIdentifier { get; }
        string ProcedureIdentifier { get; }
        string EnroutePointIdentifier { get; }
    }
}
