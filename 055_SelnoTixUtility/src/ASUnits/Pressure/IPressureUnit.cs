/*
 * Marker interface that groups pressure units under the general unit contract.
 */
namespace SelnoTix.Utility.ASUnits.Pressure
{
    public interface IPressureUnit : IUnit
    {
    }
}
