/*
 * Variant that has only the inherited Id, with no dry mass or name.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ReferencedMassAndBalanceConfiguration : MassAndBalanceConfiguration
    {
    }
}
