using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using System;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Event at a navigation point. NAVPosition and MetrologicalData describe this point itself,
    /// not the next one in the NAVLOG.
    /// </summary>
    public interface IEFlightNavEvent
    {
        /// <summary>
        /// Correspond to the nav point and NOT the next point from the NAVLOG
        /// </summary>
        IEFlightPosition NAVPosition { get; set; }
        /// <summary>
        /// Correspond to the nav point and NOT the next point from the NAVLOG
        /// </summary>
        IEFlightMetrologicalData MetrologicalData { get; set; }
        /// <summary>
        /// Index gives this event's place in the sequence.
        /// </summary>
        int Index { get; set; }
        ASLength AccumulatedDistance { get; set; }
        DateTime EntryTime { get; set; }
        /// <summary>
        /// Position is the computed 3D point; NAVPosition adds FIR, waypoint and airway data for
        /// the same point.
        /// </summary>
        ASSphereCoord3D<double, int> Position { get; set; }
        IEFuelState EntryFuelState { get; set; }
        ASMass MinimumRequiredFuel { get; set; }
        ASMass MinimumRequiredFuelIncludingContingency { get; set; }
        ASMass FuelFlow { get; set; }
        ASLength AccumulatedCALVELIADistance { get; set; }
        int TrueAirSpeed { get; set; }
        int GroundSpeed { get; set; }
        int MagneticHeading { get; set; }
        int TrueHeading { get; set; }
        int MagneticTrak { get; set; }
        int TrueTrack { get; set; }
        IEFlightPhase Phase { get; set; }
        FlightEventProcedure ProcValue { get; set; }
        bool IsSIDProcedure { get; set; }
        bool IsSTARProcedure { get; set; }
        /// <summary>
        /// Unlike the other event types, ExitTime is settable here, so callers may assign it
        /// directly.
        /// </summary>
        DateTime ExitTime { get; set; }
    }
}
