/*
 * Declares the ramp event exposed by IEFlightSequence.RampEvent: the shared event members plus a
 * Departure airport.
 */
using System;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightRampEvent
    {
        /// <summary>
        /// Unlike the on-block event, this one carries no NAVPosition or MetrologicalData, only the
        /// departure airport.
        /// </summary>
        ICAOAirport Departure { get; set; }
        int Index { get; set; }
        ASLength AccumulatedDistance { get; set; }
        DateTime EntryTime { get; set; }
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
        /// ExitTime has only a getter, so callers can set EntryTime but not ExitTime.
        /// </summary>
        DateTime ExitTime { get; }
    }
}
