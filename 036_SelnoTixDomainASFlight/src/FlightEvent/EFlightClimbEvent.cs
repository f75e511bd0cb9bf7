/*
 * Defines a navigation event fixed to the climb phase. It forwards time, position, fuel state and
 * procedure to EFlightNavEvent and creates its own EFlightPhase with the ClimbPhase code, so
 * callers cannot choose a different phase.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using System;
namespace SelnoTix.Domain.ASFlight.FlightEvent
{
    public class EFlightClimbEvent : EFlightNavEvent
    {
        public EFlightClimbEvent(DateTime eventTime,
            ASSphereCoord3D<double, Int32> blockPosition,
            EFuelState blockFuelState,
            FlightEventProcedure proc)
            : base(eventTime, blockPosition, blockFuelState,
            proc, new EFlightPhase(FlightPhaseCode.ClimbPhase))
        {
        }
    }
}
