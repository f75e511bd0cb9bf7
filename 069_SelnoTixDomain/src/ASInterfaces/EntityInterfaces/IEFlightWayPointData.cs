
/*
 * Declares read-only waypoint data: GridMORA, identifier, name, integer type, variation and
 * frequency.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightWayPointData
    {
        double GridMORA { get; }
        string Id { get; }
        string Name { get; }
        int Type { get; }
        double Variation { get; }
        double Frequency { get; }
    }
}
