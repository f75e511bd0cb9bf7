/*
 * Marker interface that groups time units under the general unit contract.
 */
namespace SelnoTix.Utility.ASUnits.Time
{
    public interface ITimeUnit : IUnit
    {
    }
}
