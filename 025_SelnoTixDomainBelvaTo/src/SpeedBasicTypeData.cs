/*
 * Pairs an estimated and an actual speed, each held as SpeedTypeData.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct SpeedBasicTypeData
    {
        public SpeedTypeData EstimatedSpeed;
        public SpeedTypeData ActualSpeed;
    }
}
