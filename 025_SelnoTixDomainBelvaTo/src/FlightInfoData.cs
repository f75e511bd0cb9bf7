/*
 * Holds a captain string and an ATC callsign string for a flight.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct FlightInfoData
    {
        public string Captain;
        public string aTCCallsign;
    }
}
