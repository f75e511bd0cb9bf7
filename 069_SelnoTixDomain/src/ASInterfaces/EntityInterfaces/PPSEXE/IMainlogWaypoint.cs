using System;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE
{
    /// <summary>
    /// Interfaces for uniform access to mainlog waypoint fields.
    /// Implementing classes are EMainLogOracleWaypoint and EMainLogCSVWaypoint
    /// In addition to the available waypoint fields, the standard mainlog waypoint
    /// adds additional fields relevant for further calculations
    /// (e.g. Default Level, Default Level Type and Default Level Source) 
    /// All waypoint details (y coordinates, etc) can be accessed directly, 
    /// so fields e.g. secondly H,  thirdly H and alternatly H are NOT available with index access
    /// </summary>
    /// <remarks>
    /// Roundtrip legs are delegated to IMainLog
    /// </remarks>
    public interface IMainlogWaypoint
    {
        /// <summary>
        /// Position of this waypoint in the log sequence.
        /// </summary>
        int Index { get; set; }
        string WaypointId { get; set; }
        string FlightLevel { get; set; }
        string WindDirection { get; set; }
        string WindVelocity { get; set; }
        string WindCorrection { get; set; }
        string SegmentMinutes { get; set; }
        /// <summary>
        /// Fields named only by number are read from the record as they stand. Keep their order
        /// stable, because the number gives the column.
        /// </summary>
        string Field7 { get; set; }
        string Field8 { get; set; }
        string Distance { get; set; }
        string Field10 { get; set; }
        string WaypointInfo { get; set; }
        string Latitude { get; set; }
        string Longitude { get; set; }
        string Variation { get; set; }

        /// <summary>
        /// Read-only; it is derived from Latitude and Longitude rather than stored.
        /// </summary>
        ASPoint Position { get; }
        string AccumulatedDistance { get; set; }
        string Minutes { get; set; }
        string Field17 { get; set; }
        string TrueAirspeed { get; set; }
        string GroundSpeed { get; set; }
        string FuelFlowPerHour { get; set; }
        string Field21 { get; set; }
        string Field22 { get; set; }
        string Temperature { get; set; }
        string RemainingFuel { get; set; }
        string Field25 { get; set; }
        string Field26 { get; set; }
        string GridMora { get; set; }
        /// <summary>
        /// Read-only display name, separate from the settable WaypointId.
        /// </summary>
        string WaypointName { get; }
    }
}
