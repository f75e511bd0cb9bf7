using System.Linq;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Entity
{
    public static class EAirwayExtensions
    {
        /// <summary>
        /// True when both points lie on the airway, as the start or end of one of its segments.
        /// </summary>
        public static bool DoesAirwayCrossBothWaypoints(this EAirway airway, IPoint first, IPoint second)
        {
            bool crosses(IPoint point) => airway.Segments.Any(s => s.From?.PointId == point.PointId || s.To?.PointId == point.PointId);
            return crosses(first) && crosses(second);
        }
    }
}
