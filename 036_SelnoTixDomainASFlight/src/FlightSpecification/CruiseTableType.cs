/*
 * Names the cruise flight level tables; members take implicit values 0 through 4.
 */
namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public enum CruiseTableType : int
    {
        StandardFlightLevel,
        RVSMFlightLevel,
        ChinaeFlightLevel,
        VFRFlightLevel,
        NonRVSMFlightLevel
    }
}
