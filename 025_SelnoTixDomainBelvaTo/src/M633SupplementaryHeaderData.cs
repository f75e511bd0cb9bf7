/*
 * Supplementary header bundling flight identification data with aircraft registration and type
 * data.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct M633SupplementaryHeaderData
    {
        public FlightTypeData FlightData;
        public AircraftTypeData AircraftData;
    }
}
