using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Utility.ASGeometry.Algorithms.Intersection_Algorithms
{
    /// <summary>
    /// A point of a path handed to <see cref="ASBorderIntersectionCalculator{T}"/>.
    /// </summary>
    public interface IPathPoint
    {
        ISphericalCoordinate Position { get; }
    }

    /// <summary>
    /// A point of a calculated path, placed by its fraction of the whole path length.
    /// </summary>
    public interface IRelativePathPoint
    {
        double Fraction { get; }
        double OverallPathDistance { get; }
        ISphericalCoordinate Position { get; }
    }

    /// <summary>
    /// A given path point that lies in an area.
    /// </summary>
    public class ASWayPoint<T> : IRelativePathPoint where T : class
    {
        public ASWayPoint(double fraction, double overallPathDistance, IPathPoint pathPoint, T area)
        {
            Fraction = fraction;
            OverallPathDistance = overallPathDistance;
            PathPoint = pathPoint;
            Area = area;
        }

        public double Fraction { get; }
        public double OverallPathDistance { get; }
        public IPathPoint PathPoint { get; }
        public ISphericalCoordinate Position => PathPoint.Position;
        public T Area { get; }
    }

    /// <summary>
    /// The first point of the path.
    /// </summary>
    public class ASFirstPathPoint<T> : ASWayPoint<T> where T : class
    {
        public ASFirstPathPoint(double overallPathDistance, IPathPoint pathPoint, T area)
            : base(0.0, overallPathDistance, pathPoint, area) { }
    }

    /// <summary>
    /// The last point of the path.
    /// </summary>
    public class ASLastPathPoint<T> : ASWayPoint<T> where T : class
    {
        public ASLastPathPoint(double overallPathDistance, IPathPoint pathPoint, T area)
            : base(1.0, overallPathDistance, pathPoint, area) { }
    }

    /// <summary>
    /// A given path point that lies in no area.
    /// </summary>
    public class ASNoAreaPoint : IRelativePathPoint
    {
        public ASNoAreaPoint(double fraction, double overallPathDistance, IPathPoint pathPoint)
        {
            Fraction = fraction;
            OverallPathDistance = overallPathDistance;
            PathPoint = pathPoint;
        }

        public double Fraction { get; }
        public double OverallPathDistance { get; }
        public IPathPoint PathPoint { get; }
        public ISphericalCoordinate Position => PathPoint.Position;
    }

    /// <summary>
    /// A point where the path crosses from one area into another.
    /// </summary>
    public class ASBorderIntersectionPoint<T> : IRelativePathPoint where T : class
    {
        private readonly List<T> m_IntersectingAreas;

        public ASBorderIntersectionPoint(double fraction, double overallPathDistance, ISphericalCoordinate position,
            T area, T previousArea, IEnumerable<T> intersectingAreas, object payload)
        {
            Fraction = fraction;
            OverallPathDistance = overallPathDistance;
            Position = position;
            Area = area;
            PreviousArea = previousArea;
            m_IntersectingAreas = intersectingAreas?.ToList() ?? new List<T>();
            Payload = payload;
        }

        public double Fraction { get; }
        public double OverallPathDistance { get; }
        public ISphericalCoordinate Position { get; private set; }
        /// <summary>Area entered at this point.</summary>
        public T Area { get; }
        /// <summary>Area left at this point.</summary>
        public T PreviousArea { get; }
        public IEnumerable<T> IntersectingAreas => m_IntersectingAreas;
        public object Payload { get; }

        /// <summary>
        /// Joins a crossing found again at the same path distance: the position becomes the
        /// middle of both, the areas are united.
        /// </summary>
        public void MergeIntersectionPoint(ISphericalCoordinate position, IEnumerable<T> areas)
        {
            if (position != null)
            {
                Position = Position == null ? position
                    : new ASSphereCoord2D((Position.Latitude + position.Latitude) / 2, (Position.Longitude + position.Longitude) / 2);
            }
            if (areas != null)
            {
                m_IntersectingAreas.AddRange(areas.Where(a => !m_IntersectingAreas.Contains(a)));
            }
        }
    }
}
