/*
 * Thins a route by dropping each point that is at most 0.001 from the point just before it, as
 * measured by the intersector. The first point is always kept, and a null list gives an empty one.
 */
using System.Collections.Generic;
using SelnoTix.Utility.GeoTools;

namespace SelnoTix.BusinessLogic.OverflightCost
{
    internal static class PointListExtensions
    {
        public static IList<IPoint> GeographicallyDistinct(this IList<IPoint> points, AreaIntersector areaIntersector)
        {
            List<IPoint> distinctPoints = new List<IPoint>();

            if (points == null)
            {
                return distinctPoints;
            }            

            bool first = true;
            IPoint lastPoint = null;
            foreach (IPoint p in points)
            {
                //Remove points that are too close to each other
                if (first || areaIntersector.Distance(p, lastPoint) > 1e-3)
                {
                    distinctPoints.Add(p);
                }
                first = false;
                // lastPoint moves on even when p is dropped, so a slow drift of points, each
                // within 0.001 of the previous one, is dropped entirely.
                lastPoint = p;
            }

            return distinctPoints;
        }
    }
}
