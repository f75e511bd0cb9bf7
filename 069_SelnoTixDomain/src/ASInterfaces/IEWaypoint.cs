/*
 * A waypoint exposes only a reference position, typed as object.
 */
namespace SelnoTix.Domain.ASInterfaces
{
    public interface IEWaypoint
    {
        object ReferencePosition { get; }
    }
}
