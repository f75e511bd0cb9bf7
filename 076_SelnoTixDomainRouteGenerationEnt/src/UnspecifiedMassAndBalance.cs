/*
 * Variant that adds nothing to the inherited Id, dry mass and name.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class UnspecifiedMassAndBalance: MassAndBalanceConfigurationBase
    {
    }
}
