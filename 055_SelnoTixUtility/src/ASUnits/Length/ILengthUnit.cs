/*
 * Marker for lengths: NauticalMile treats any implementer as compatible.
 */
namespace SelnoTix.Utility.ASUnits.Length
{
    public interface ILengthUnit : IUnit
    {
    }
}
