/*
 * Gives a landing result for one airport: ICAO id, landing flap and runway, weather, a limit code,
 * and the maximum quick-turnaround and runway landing weights.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERWALandingAirportResult
    {
        string AirportICAOId { get; set; }
        string LandingFlap { get; set; }
        string SelectedRunway { get; set; }
        IEAirportMetCondition Weather { get; set; }
        string LimitCode { get; set; }
        ASMass MaxQuickTurnaroundWeight { get; set; }
        ASMass MaxRunwayLandingWeight { get; set; }
    }
}
