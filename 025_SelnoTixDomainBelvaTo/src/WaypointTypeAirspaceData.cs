/*
 * Airspace details for a waypoint: name, ICAO code and an array of radio frequencies.
 */
namespace SelnoTix.Domain.BelvaTo
{

    public struct WaypointTypeAirspaceData
    {

        public string AirspaceName;

        public string AirspaceIcaoCode;

        public float[] RadioFrequency;
    }
}
