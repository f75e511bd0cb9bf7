/*
 * Nine fuel states numbered explicitly from 0 to 8, running from Ramp through OnBlock.
 */
using System.Diagnostics.CodeAnalysis;

namespace SelnoTix.Domain.ASFlight.Entity.FlightCalculation
{
    public enum FuelStates
    {
        Ramp = 0,
        TakeOff = 1,
        Climb = 2,
        Cruise = 3,
        CruiseClimb = 4,
        CruiseDescend = 5,
        Descend = 6,
        Landing = 7,
        OnBlock = 8
    }
}
