/*
 * Declares one point of a calculated flight. It carries an index, entry time, position,
 * accumulated distances, entry fuel state, required fuel, fuel flow, speeds, headings, tracks,
 * phase and procedure flags. ExitTime has only a getter, so callers cannot set it through this
 * interface.
 */
using System;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightEvent
    {
        int Index { get; set; }
        ASLength AccumulatedDistance { get; set; }
        DateTime EntryTime { get; set; }
        /// <summary>
        /// Position is a three-dimensional sphere coordinate typed as double and int.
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
        /// <summary>
        /// ProcValue, IsSIDProcedure and IsSTARProcedure are separately settable, so nothing in
        /// this contract keeps them consistent.
        /// </summary>
        FlightEventProcedure ProcValue { get; set; }
        bool IsSIDProcedure { get; set; }
        bool IsSTARProcedure { get; set; }
        DateTime ExitTime { get; }
    }
}
