/*
 * Lists speed units; zero is Knots, so an unset field reads as knots.
 */
namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities
{
    public enum SpeedUnit
    {
        Knots = 0,
        Mach = 1,
        Kilometer = 2
    }
}
