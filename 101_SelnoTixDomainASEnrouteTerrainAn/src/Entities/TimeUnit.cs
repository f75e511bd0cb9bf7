/*
 * Lists time units; zero is Seconds, so an unset field reads as seconds.
 */
namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities
{
    public enum TimeUnit
    {
        Seconds = 0,
        Minutes = 1,
        Hours = 2
    }
}
