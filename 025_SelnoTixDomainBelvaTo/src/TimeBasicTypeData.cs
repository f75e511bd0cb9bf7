/*
 * Pairs an estimated and an actual time point, each held as TimeTypeData.
 */
namespace SelnoTix.Domain.BelvaTo
{

    public struct TimeBasicTypeData
    {
        public TimeTypeData EstimatedTime;
        public TimeTypeData ActualTime;
    }

}
