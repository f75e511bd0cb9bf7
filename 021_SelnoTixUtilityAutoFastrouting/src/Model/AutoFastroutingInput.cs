/*
 * Plain data carriers for an auto-fastrouting run. AutoFastroutingInput gathers the whole request,
 * and the smaller classes describe points, track data, procedure identifiers, and route start and
 * end items. Each one implements its interface with auto-properties only, and nothing here
 * validates values. The list properties start as empty lists, so callers can add to them without a
 * null check, while PacotsData and each SRS Points sequence start as null.
 */
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.AutoFastrouting.Model.Interface;

namespace SelnoTix.Utility.AutoFastrouting.Model
{
    /// <summary>
    /// Positions are given as separate latitude and longitude doubles, not as coordinate objects.
    /// </summary>
    public class AutoFastroutingInput : IAutoFastroutingInput
    {
        public string NavDataConnectionString { get; set; }
        public string AccountIdentifier { get; set; }
        public string DepartureAirportIcaoIdentifier { get; set; }
        public double DepartureAirportLatitude { get; set; }
        public double DepartureAirportLongitude { get; set; }
        public string DestinationAirportIcaoIdentifier { get; set; }
        public double DestinationAirportLatitude { get; set; }
        public double DestinationAirportLongitude { get; set; }
        public DateTime DepartureTime { get; set; }
        public CalculationMethod CalculationMethod { get; set; }
        public int AircraftCruiseSpeed { get; set; }
        public string AircraftType { get; set; }
        public bool DrawWeekendRoutes { get; set; }
        public bool LoadNAT { get; set; }
        /// <summary>
        /// ViaList and NotViaList hold points of the same IAutoFastroutingPoint shape, and a setter
        /// can still replace either one with null.
        /// </summary>
        public List<IAutoFastroutingPoint> ViaList { get; set; } = new List<IAutoFastroutingPoint>();
        public List<IAutoFastroutingPoint> NotViaList { get; set; } = new List<IAutoFastroutingPoint>();
        /// <summary>
        /// This is a single string, unlike the point lists beside it.
        /// </summary>
        public string AvoidFIR { get; set; }
        public double MaxRouteDistanceFactor { get; set; }
        public int MaxCourseDiff { get; set; }
        public int StarArrivalRange { get; set; }
        public int ArrivalRange { get; set; }
        /// <summary>
        /// The from-point fields repeat AutoFastroutingPoint's id, identifier, FIR and position,
        /// kept flat on the input.
        /// </summary>
        public int FromPointId { get; set; }
        public string FromPointIdentifier { get; set; }
        public string FromPointFirIdentifier { get; set; }
        public double FromPointLatitude { get; set; }
        public double FromPointLongitude { get; set; }
        public bool AllowReturningPseudoWaypoints { get; set; }
        public bool AllowUsingLowerAirwaysNearDestination { get; set; }
        public bool ForceUsingOTS { get; set; }
        public string WXDirectoryPath { get; set; }
        public string MetDirectoryPath { get; set; }
        public List<IUserWaypoint> UserWaypoints { get; set; } = new List<IUserWaypoint>();
        /// <summary>
        /// Procedures are named by airport, procedure and enroute point identifiers, in the shape
        /// AutorouteProcedureIdentifier holds.
        /// </summary>
        public List<IProcedureIdentifier> NoUseSids { get; set; } = new List<IProcedureIdentifier>();
        public List<IProcedureIdentifier> NoUseStars { get; set; } = new List<IProcedureIdentifier>();
        /// <summary>
        /// There is no initializer, so this stays null until it is set, unlike the lists above.
        /// </summary>
        public IEnumerable<IAutoFastroutingSRSData> PacotsData { get; set; }
    }

    /// <summary>
    /// Carries a user-defined flag next to the point id and position.
    /// </summary>
    public class AutoFastroutingPoint : IAutoFastroutingPoint
    {
        public int PointId { get; set; }
        public bool IsPointUserDefined { get; set; }
        public string Identifier { get; set; }
        public string Name { get; set; }
        public string FIR { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }

    /// <summary>
    /// Points has no initializer and stays null until it is set.
    /// </summary>
    public class AutoFastroutingSRSData : IAutoFastroutingSRSData
    {
        public int SRSId { get; set; }
        public string Identifier { get; set; }
        public bool IsOTSTrack { get; set; }
        public IEnumerable<IAutoFastroutingSRSPoint> Points { get; set; }
    }

    public class AutoFastroutingSRSPoint : IAutoFastroutingSRSPoint
    {
        public int PointId { get; set; }
        public string Identifier { get; set; }
        /// <summary>
        /// Number is a plain int, and no ordering of points is enforced here.
        /// </summary>
        public int Number { get; set; }
    }

    public class AutorouteProcedureIdentifier : IProcedureIdentifier
    {
        public string AirportIdentifier { get; set; }
        public string ProcedureIdentifier { get; set; }
        public string EnroutePointIdentifier { get; set; }
    }

    /// <summary>
    /// Has the same fields as AutorouteEndItem, plus a Type value.
    /// </summary>
    public class AutorouteStartItem : IAutorouteStartItem
    {
        public int PointId { get; set; }
        public string Identifier { get; set; }
        public string FIR { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public string Name { get; set; }
        public AutorouteStartItemType Type { get; set; }
    }

    /// <summary>
    /// Lacks the Type value that AutorouteStartItem carries.
    /// </summary>
    public class AutorouteEndItem : IAutorouteEndItem
    {
        public int PointId { get; set; }
        public string Identifier { get; set; }
        public string FIR { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public string Name { get; set; }
    }
}
