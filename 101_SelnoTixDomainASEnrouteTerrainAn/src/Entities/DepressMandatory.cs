/*
 * A three-state flag: zero is NoValue, so unset stays distinct from an explicit False.
 */
namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities
{
    public enum DepressMandatory
    {
        NoValue = 0,
        True = 1,
        False = 2
    }
}
