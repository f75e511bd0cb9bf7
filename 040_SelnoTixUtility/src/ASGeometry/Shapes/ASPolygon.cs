using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Utility.ASGeometry.Shapes
{
    /// <summary>
    /// A polygon given by its outer ring (<see cref="Boundary"/>), planar or on the sphere. The
    /// ring may or may not repeat its first point at the end. On the sphere the tests work in
    /// latitude/longitude degrees, with the longitudes of the ring unwrapped across 180°.
    /// </summary>
    [Serializable]
    public class ASPolygon : ASSurface
    {
        private static readonly Regex s_WKTPolygonSpecification = new Regex(@"^\s*POLYGON\s*\(\s*\((?<Ring>[^\(\)]+)\)", RegexOptions.IgnoreCase);

        private ASPolyline m_Boundary;

        public ASPolygon()
        {
            m_Boundary = new ASPolyline();
        }

        public ASPolygon(ASPolyline boundary)
        {
            m_Boundary = boundary ?? throw new ArgumentNullException(nameof(boundary));
        }

        /// <summary>
        /// Reads "POLYGON ((lon lat, ...)[, (...)])" as spherical coordinates (see
        /// <see cref="ASPoint.FromWKT"/>); only the outer ring is kept.
        /// </summary>
        public static ASPolygon FromWKT(string polygonWKT)
        {
            if (string.IsNullOrWhiteSpace(polygonWKT))
                throw new ArgumentNullException(nameof(polygonWKT), "Illegal WKT string provided");

            Match match = s_WKTPolygonSpecification.Match(polygonWKT);
            if (!match.Success)
                throw new ArgumentException("Illegal type or malformed string provided to ASPolygon parser '" + polygonWKT + "'");

            var boundary = new ASPolyline();
            foreach (string ordinates in match.Groups["Ring"].Value.Split(','))
            {
                boundary.AddPoint(ASPoint.FromWKT(ordinates.Trim()));
            }
            return new ASPolygon(boundary);
        }

        public ASPolyline Boundary => m_Boundary;

        /// <summary>
        /// A polygon needs at least three distinct vertices.
        /// </summary>
        public virtual bool IsValid => getRing().Distinct().Count() >= 3;

        public override bool IsInside(ASPoint point, double tolerance = double.Epsilon)
        {
            List<ASVector2> ring = getRing();
            if (ring.Count < 3)
                return false;
            ASVector2 p = toRingSpace(point, ring);
            return distanceToBoundary(p, ring) <= tolerance || contains(p, ring);
        }

        public override bool IsEnclosed(ASPoint point, double tolerance = double.Epsilon)
        {
            List<ASVector2> ring = getRing();
            if (ring.Count < 3)
                return false;
            ASVector2 p = toRingSpace(point, ring);
            return distanceToBoundary(p, ring) > tolerance && contains(p, ring);
        }

        /// <summary>
        /// Area in squared coordinate units (degrees² on the sphere).
        /// </summary>
        public override double ComputeArea
        {
            get
            {
                List<ASVector2> ring = getRing();
                double sum = 0.0;
                for (int i = 0, j = ring.Count - 1; i < ring.Count; j = i++)
                {
                    sum += (ring[j].X * ring[i].Y) - (ring[i].X * ring[j].Y);
                }
                return Math.Abs(sum) / 2.0;
            }
        }

        public override double ComputeBoundaryLength => getEdges().Sum(e => e.Length);

        public override ASBoundingBox ComputeBoundingBox => m_Boundary.ComputeBoundingBox;

        /// <summary>
        /// The mean of the ring's vertices.
        /// </summary>
        public override ASPoint ComputeCenterPoint
        {
            get
            {
                List<ASVector2> ring = getRing();
                if (ring.Count == 0)
                    throw new ASGeometryException();
                double x = ring.Average(v => v.X);
                double y = ring.Average(v => v.Y);
                if (IsBoundarySpherical())
                {
                    y = ((y + 540.0) % 360.0) - 180.0;
                    return new ASPoint(new ASSphereCoord2D<double>(x, y));
                }
                return new ASPoint(x, y);
            }
        }

        public override double ComputeRadius
        {
            get
            {
                ASPoint center = ComputeCenterPoint;
                return m_Boundary.PointSet.Max(p => center.Calculate2DDistance(p));
            }
        }

        /// <summary>
        /// The points where the segment crosses the border, as <see cref="ASPosition2D"/> /
        /// <see cref="ASPosition3D"/>, ordered from the segment's source point.
        /// </summary>
        public override IEnumerable<ASShape> ComputeBorderIntersections(ASSegment segment, double tolerance = double.Epsilon)
        {
            var crossings = new List<Tuple<double, ASPoint>>();
            foreach (ASSegment edge in getEdges())
            {
                ASPoint p = null;
                if (segment.Intersects(edge, ref p, tolerance) && p != null &&
                    !crossings.Any(c => c.Item2.Calculate2DDistance(p) <= Math.Max(tolerance, 1e-9)))
                {
                    crossings.Add(new Tuple<double, ASPoint>(segmentParameter(segment, p), p));
                }
            }
            return crossings.OrderBy(c => c.Item1)
                .Select(c => c.Item2.Is3DPoint ? (ASShape)new ASPosition3D(c.Item2) : new ASPosition2D(c.Item2))
                .ToList();
        }

        /// <summary>
        /// Cheap pre-test: false when the segment lies wholly beside the polygon's extent.
        /// </summary>
        public override bool CanIntersect(ASSegment segment)
        {
            List<ASVector2> ring = getRing();
            if (ring.Count == 0)
                return false;
            ASVector2 a = toRingSpace(segment.SourcePoint, ring);
            ASVector2 b = toRingSpace(segment.TargetPoint, ring);
            return Math.Max(a.X, b.X) >= ring.Min(v => v.X) && Math.Min(a.X, b.X) <= ring.Max(v => v.X) &&
                   Math.Max(a.Y, b.Y) >= ring.Min(v => v.Y) && Math.Min(a.Y, b.Y) <= ring.Max(v => v.Y);
        }

        /// <summary>
        /// The part of the segment that lies in the polygon: one <see cref="ASSegment"/> per piece
        /// inside (an <see cref="ASPosition2D"/> where it only touches the border).
        /// </summary>
        public virtual IEnumerable<ASShape> ComputeIntersections(ASSegment segment, double tolerance = double.Epsilon)
        {
            var parameters = new List<double> { 0.0, 1.0 };
            foreach (ASSegment edge in getEdges())
            {
                ASPoint p = null;
                if (segment.Intersects(edge, ref p, tolerance) && p != null)
                    parameters.Add(Math.Max(0.0, Math.Min(1.0, segmentParameter(segment, p))));
            }
            parameters = parameters.Distinct().OrderBy(t => t).ToList();

            var pieces = new List<ASShape>();
            for (int i = 0; i + 1 < parameters.Count; ++i)
            {
                double t0 = parameters[i], t1 = parameters[i + 1];
                if (IsInside(segment.CalculateIntermediatePoint((t0 + t1) / 2.0), Math.Max(tolerance, 1e-9)))
                    pieces.Add(new ASSegment(segment.CalculateIntermediatePoint(t0), segment.CalculateIntermediatePoint(t1)));
            }
            if (pieces.Count == 0 && parameters.Count > 2)
            {
                ASPoint touch = segment.CalculateIntermediatePoint(parameters[1]);
                if (IsInside(touch, Math.Max(tolerance, 1e-9)))
                    pieces.Add(new ASPosition2D(touch));
            }
            return pieces;
        }

        public override string ToWKTString()
        {
            List<ASPoint> points = m_Boundary.PointSet.ToList();
            if (points.Count > 0 && points.First() != points.Last())
                points.Add(points.First());
            return string.Format("POLYGON (({0}))", string.Join(", ", points.Select(p => p.Coordinate.ToWKTString())));
        }

        public override bool IsBoundarySpherical()
        {
            return m_Boundary.PointSet.Count > 0 && m_Boundary.PointSet.All(p => p.IsSpherical);
        }

        #region helpers

        /// <summary>
        /// The edges of the closed ring.
        /// </summary>
        private List<ASSegment> getEdges()
        {
            List<ASSegment> edges = m_Boundary.PointSet.Count > 1 ? m_Boundary.GetLines() : new List<ASSegment>();
            if (m_Boundary.PointSet.Count > 2 && m_Boundary.FirstPoint != m_Boundary.LastPoint)
                edges.Add(new ASSegment(m_Boundary.LastPoint, m_Boundary.FirstPoint));
            return edges;
        }

        /// <summary>
        /// Ring vertices as (x, y) or (lat, lon) without the closing repeat; on the sphere each
        /// longitude is moved by ±360° to lie within 180° of the one before.
        /// </summary>
        private List<ASVector2> getRing()
        {
            bool spherical = IsBoundarySpherical();
            var ring = new List<ASVector2>();
            foreach (ASPoint point in m_Boundary.PointSet)
            {
                ASVector2 v = point.Coordinate.Vector2D;
                if (spherical && ring.Count > 0)
                    v.Y = unwrap(v.Y, ring[ring.Count - 1].Y);
                ring.Add(v);
            }
            if (ring.Count > 1 && ring[0] == ring[ring.Count - 1])
                ring.RemoveAt(ring.Count - 1);
            return ring;
        }

        private ASVector2 toRingSpace(ASPoint point, List<ASVector2> ring)
        {
            ASVector2 v = point.Coordinate.Vector2D;
            if (IsBoundarySpherical() && ring.Count > 0)
                v.Y = unwrap(v.Y, (ring.Min(r => r.Y) + ring.Max(r => r.Y)) / 2.0);
            return v;
        }

        private static double unwrap(double lon, double reference)
        {
            while (lon - reference > 180.0) lon -= 360.0;
            while (lon - reference < -180.0) lon += 360.0;
            return lon;
        }

        /// <summary>
        /// Even-odd rule: a ray from p crosses the ring an odd number of times when p is inside.
        /// </summary>
        private static bool contains(ASVector2 p, List<ASVector2> ring)
        {
            bool inside = false;
            for (int i = 0, j = ring.Count - 1; i < ring.Count; j = i++)
            {
                if ((ring[i].Y > p.Y) != (ring[j].Y > p.Y) &&
                    p.X < ((ring[j].X - ring[i].X) * (p.Y - ring[i].Y) / (ring[j].Y - ring[i].Y)) + ring[i].X)
                {
                    inside = !inside;
                }
            }
            return inside;
        }

        private static double distanceToBoundary(ASVector2 p, List<ASVector2> ring)
        {
            double min = double.MaxValue;
            for (int i = 0, j = ring.Count - 1; i < ring.Count; j = i++)
            {
                ASVector2 d = ring[i] - ring[j];
                double len2 = d.CalculateDotProduct(d);
                double t = len2 <= 0.0 ? 0.0 : Math.Max(0.0, Math.Min(1.0, (p - ring[j]).CalculateDotProduct(d) / len2));
                min = Math.Min(min, (ring[j] + (d * t)).Distance(p));
            }
            return min;
        }

        /// <summary>
        /// Position of p along the segment, 0 at its source and 1 at its target.
        /// </summary>
        private static double segmentParameter(ASSegment segment, ASPoint p)
        {
            ASVector2 s = segment.SourcePoint.Coordinate.Vector2D;
            ASVector2 d = segment.TargetPoint.Coordinate.Vector2D - s;
            ASVector2 q = p.Coordinate.Vector2D;
            if (segment.IsBoundarySpherical())
            {
                d.Y = unwrap(d.Y, 0.0);
                q.Y = unwrap(q.Y, s.Y);
            }
            double len2 = d.CalculateDotProduct(d);
            return len2 <= 0.0 ? 0.0 : (q - s).CalculateDotProduct(d) / len2;
        }

        #endregion
    }
}
