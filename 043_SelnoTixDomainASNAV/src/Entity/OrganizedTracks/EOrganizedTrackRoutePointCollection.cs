using System.Collections.Generic;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// The route points of a track, in route order.
    /// </summary>
    public class EOrganizedTrackRoutePointCollection : List<IEOrganizedTrackRoutePoint>, IEOrganizedTrackRoutePointCollection
    {
    }
}
