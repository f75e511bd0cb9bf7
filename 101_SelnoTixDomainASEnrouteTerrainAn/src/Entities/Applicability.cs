/*
 * Says which case a setting applies to; Both is its own value, not Driftdown and OxygenEscape
 * combined.
 */
namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities
{
    public enum Applicability
    {
        Driftdown = 0,
        OxygenEscape = 1,
        Both = 2
    }
}
