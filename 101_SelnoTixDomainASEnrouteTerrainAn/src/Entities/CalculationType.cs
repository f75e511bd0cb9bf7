/*
 * Lists calculation kinds; zero is NoValue, so a default field means none chosen.
 */
namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities
{
    public enum CalculationType
    {
        NoValue = 0,
        EngineInop = 1,
        Depress = 2,
        Combined = 3,
        Split = 4
    }
}
