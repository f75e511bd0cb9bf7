/*
 * Sorts airport information entries as information, restriction or unknown.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum AirportInfoCategory
    {
        Information,
        Restriction,
        Unknown
    }
}
