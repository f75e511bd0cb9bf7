/*
 * Airway reference given as a Value string plus a Type string.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct WaypointTypeAirwayData
    {
        public string Value;
        public string Type;
    }
}
