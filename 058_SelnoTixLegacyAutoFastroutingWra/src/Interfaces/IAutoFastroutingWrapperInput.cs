/*
 * Collects the inputs of one routing request into a mutable property bag: departure and
 * destination airports with coordinates, an optional from-point, via and not-via point lists,
 * procedure exclusions, user waypoints, track lists and tuning limits. Every member has a public
 * setter, and the interface sets no defaults and makes no checks, so null lists, empty strings and
 * out-of-range numbers reach whatever consumes it unchanged.
 */
using System.Collections.Generic;

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public interface IAutoFastroutingWrapperInput
    {
        bool AllowReturningPseudoWaypoints { get; set; }
        string NavDataConnectionString { get; set; }
        /// <summary>
        /// Random and CALVELIA share one underlying value, so either name selects the same method
        /// here.
        /// </summary>
        WrapperCalculationMethod CalculationMethod { get; set; }
        int AircraftCruiseSpeed { get; set; }
        string DepartureAirportIcaoIdentifier { get; set; }
        double DepartureAirportLatitude { get; set; }
        double DepartureAirportLongitude { get; set; }
        string DestinationAirportIcaoIdentifier { get; set; }
        double DestinationAirportLatitude { get; set; }
        double DestinationAirportLongitude { get; set; }
        bool DrawWeekendRoutes { get; set; }
        bool LoadNAT { get; set; }
        /// <summary>
        /// Via and not-via entries are matched only by their integer PointId.
        /// </summary>
        List<IAutoFastroutingWrapperPoint> ViaList { get; set; }
        List<IAutoFastroutingWrapperPoint> NotViaList { get; set; }
        string AvoidFIR { get; set; }
        double MaxRouteDistanceFactor { get; set; }
        int MaxCourseDiff { get; set; }
        int StarArrivalRange { get; set; }
        int ArrivalRange { get; set; }
        string FromPointIdentifier { get; set; }
        string FromPointFirIdentifier { get; set; }
        double FromPointLatitude { get; set; }
        double FromPointLongitude { get; set; }
        bool ForceUsingOTS { get; set; }
        string AircraftType { get; set; }
        int FromPointId { get; set; }
        bool AllowUsingLowerAirwaysNearDestination { get; set; }
        string WXDirectoryPath { get; set; }
        string MetDirectoryPath { get; set; }
        List<IAutoFastroutingWrapperUserWaypoint> UserWaypoints { get; set; }
        List<IAutoFastroutingWrapperProcedureIdentifier> NoUseSids { get; set; }
        List<IAutoFastroutingWrapperProcedureIdentifier> NoUseStars { get; set; }
        string AccountIdentifier { get; set; }
        List<IAutoFastroutingWrapperSRSData> PacotsList { get; set; }
    }
}
