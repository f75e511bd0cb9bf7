/*
 * Lists the two currency units; USD is 0 and therefore the default.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum CurrencyUnit
    {
        USD,
        Euro
    }
}
