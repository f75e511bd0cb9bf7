/*
 * Lists weight units; zero is Pound, so an unset field reads as pounds.
 */
namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities
{
    public enum WeightUnit
    {
        Pound = 0,
        Kilogram = 1
    }
}
