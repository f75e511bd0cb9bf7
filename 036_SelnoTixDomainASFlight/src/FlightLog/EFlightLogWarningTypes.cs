/*
 * Flight log warning kinds; the offload aliases share values with PaxOffLoad and CargoOffLoad.
 */
namespace SelnoTix.Domain.ASFlight.FlightLog
{
    public enum EFlightLogWarningTypes : int
    {
        None,
        PaxOffLoad,
        CargoOffLoad,
        PaxAutoOffloaded = PaxOffLoad,
        LoadAutoOffloaded = CargoOffLoad,
    }
}
