/*
 * Wind as a direction paired with a speed, each with its own unit.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct WindTypeData
    {
        public DirectionTypeData DirectionTypeData;
        public SpeedTypeData SpeedTypeData;
    }
}
