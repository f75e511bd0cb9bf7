/*
 * Lists drift-down methods; zero is NoValue, so a default field means unset.
 */
namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities
{
    public enum DriftDownMethod
    {
        NoValue = 0,
        One = 1,
        Two = 2,
        Optimum = 3
    }
}
