/*
 * Abstract base from which the entity classes derive; its protected constructor means only
 * subclasses can create instances.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public abstract class EntityBase
    {
        protected EntityBase()
        {
        }
    }
}
