/*
 * Route item contract exposing only a settable item name.
 */
namespace SelnoTix.Domain.ASRoute.Entity
{
    public interface IEATCRouteItem
    {
        string ItemName { get; set; }
    }
}
