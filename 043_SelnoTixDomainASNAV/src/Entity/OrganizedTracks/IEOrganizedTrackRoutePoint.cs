using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// A point of a track's route: a named fix or a latitude/longitude.
    /// </summary>
    public interface IEOrganizedTrackRoutePoint
    {
        string Name { get; set; }
        ISphericalCoordinate Position { get; set; }
    }
}
