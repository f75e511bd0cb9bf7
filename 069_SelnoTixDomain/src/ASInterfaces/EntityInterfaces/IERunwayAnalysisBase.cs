/*
 * Shared base of the runway analysis request and result: a read-only airport and flight phases and
 * a settable aircraft.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERunwayAnalysisBase
    {
        IAirport Airport { get; }
        IEAircraft Aircraft { get; set; }
        RunwayAnalysisFlightPhase FlightPhases { get; }
    }
}
