/*
 * Lists three data scope levels; Global is 0 and therefore the default.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum DataLevel
    {
        Global,
        Parnter,
        Account
    }
}
