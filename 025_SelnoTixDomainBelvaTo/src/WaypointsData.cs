/*
 * Holds the route's waypoint list together with extra element content.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.BelvaTo
{
    public struct WaypointsData
    {
        public List<WaypointData> WaypointDataList;
        public ExtraElementData Any;
    }
}
