/*
 * Pairs an estimated and an actual weight, each held as WeightTypeData.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct WaypointTypeData
    {
        public WeightTypeData EstimatedData;
        public WeightTypeData ActualData;
    }
}
