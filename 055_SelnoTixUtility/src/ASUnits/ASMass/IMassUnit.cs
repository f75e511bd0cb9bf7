/*
 * Marker for mass units; it adds no members to IUnit.
 */
namespace SelnoTix.Utility.ASUnits.ASMass
{
    public interface IMassUnit : IUnit
    {
    }
}
