/*
 * Marker interface that groups temperature units under the general unit contract.
 */
namespace SelnoTix.Utility.ASUnits.Temperature
{
    public interface ITemperatureUnit : IUnit
    {
    }
}
