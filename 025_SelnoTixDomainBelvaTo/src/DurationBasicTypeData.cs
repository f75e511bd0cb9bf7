/*
 * Pairs an estimated and an actual duration, each held as DurationTypeData.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct DurationBasicTypeData
    {
        public DurationTypeData EstimatedTimeData;
        public DurationTypeData ActualTimeData;
    }
}
