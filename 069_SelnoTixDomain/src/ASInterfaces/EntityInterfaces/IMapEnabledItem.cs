/*
 * An item shown on a map: a coordinate, a display name and settable extra display text.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IMapEnabledItem
    {
        ICoordinate DisplayCoordinate { get; }

        string DisplayName { get; }

        string AdditionalDisplayInfo { get; set; }
    }
}
