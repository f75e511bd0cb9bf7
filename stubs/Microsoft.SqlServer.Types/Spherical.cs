// Stand-in for the spatial engine inside Microsoft.SqlServer.Types (SQL Server's geography type,
// whose native library exists only for Windows). Great-circle helpers used by SqlGeography; the
// planar work is handed on to NetTopologySuite.
using System;
using System.Collections.Generic;
using System.Linq;
using NetTopologySuite.Geometries;

namespace Microsoft.SqlServer.Types
{
    /// <summary>
    /// Earth as a sphere: unit vectors, great-circle distances and arc intersections, and the
    /// conversion of geographic shapes into lon/lat planes where NetTopologySuite can work on them
    /// (edges densified along great circles, longitudes unwrapped across 180°).
    /// </summary>
    internal static class Spherical
    {
        internal const double EarthRadius = 6371008.8; // metres, mean radius
        internal const double MaxStepDegrees = 0.5;
        private const double AngleTolerance = 1e-9;

        internal static double[] ToVector(Coordinate c)
        {
            double lat = c.Y * Math.PI / 180, lon = c.X * Math.PI / 180;
            return new[] { Math.Cos(lat) * Math.Cos(lon), Math.Cos(lat) * Math.Sin(lon), Math.Sin(lat) };
        }

        internal static Coordinate ToCoordinate(double[] v)
        {
            return new Coordinate(Math.Atan2(v[1], v[0]) * 180 / Math.PI, Math.Atan2(v[2], Math.Sqrt(v[0] * v[0] + v[1] * v[1])) * 180 / Math.PI);
        }

        private static double Dot(double[] a, double[] b) => a[0] * b[0] + a[1] * b[1] + a[2] * b[2];
        private static double[] Cross(double[] a, double[] b) => new[] { a[1] * b[2] - a[2] * b[1], a[2] * b[0] - a[0] * b[2], a[0] * b[1] - a[1] * b[0] };
        private static double Norm(double[] a) => Math.Sqrt(Dot(a, a));
        private static double[] Scale(double[] a, double s) => new[] { a[0] * s, a[1] * s, a[2] * s };
        private static double[] Normalize(double[] a) => Scale(a, 1.0 / Norm(a));

        /// <summary>Angle between two unit vectors in radians.</summary>
        internal static double Angle(double[] a, double[] b) => Math.Atan2(Norm(Cross(a, b)), Dot(a, b));

        internal static double Distance(Coordinate a, Coordinate b) => Angle(ToVector(a), ToVector(b)) * EarthRadius;

        private static bool OnArc(double[] p, double[] a, double[] b)
        {
            return Math.Abs(Angle(a, p) + Angle(p, b) - Angle(a, b)) < AngleTolerance;
        }

        /// <summary>Distance in metres from p to the great-circle arc a-b.</summary>
        internal static double DistanceToArc(Coordinate p, Coordinate a, Coordinate b)
        {
            double[] vp = ToVector(p), va = ToVector(a), vb = ToVector(b);
            double[] n = Cross(va, vb);
            double ends = Math.Min(Angle(vp, va), Angle(vp, vb));
            if (Norm(n) < AngleTolerance)
                return ends * EarthRadius;
            n = Normalize(n);
            double[] c = Normalize(Scale(n, -Dot(vp, n)).Zip(vp, (x, y) => x + y).ToArray());
            return (OnArc(c, va, vb) ? Math.Min(ends, Angle(vp, c)) : ends) * EarthRadius;
        }

        /// <summary>The points where the great-circle arcs a1-a2 and b1-b2 cross.</summary>
        internal static IEnumerable<Coordinate> ArcIntersections(Coordinate a1, Coordinate a2, Coordinate b1, Coordinate b2)
        {
            double[] va1 = ToVector(a1), va2 = ToVector(a2), vb1 = ToVector(b1), vb2 = ToVector(b2);
            double[] line = Cross(Cross(va1, va2), Cross(vb1, vb2));
            if (Norm(line) < AngleTolerance)
                yield break;
            line = Normalize(line);
            foreach (double[] c in new[] { line, Scale(line, -1) })
            {
                if (OnArc(c, va1, va2) && OnArc(c, vb1, vb2))
                    yield return ToCoordinate(c);
            }
        }

        /// <summary>Intermediate point at fraction f of the great-circle arc a-b.</summary>
        internal static Coordinate Interpolate(Coordinate a, Coordinate b, double f)
        {
            double[] va = ToVector(a), vb = ToVector(b);
            double d = Angle(va, vb);
            if (d < AngleTolerance)
                return a.Copy();
            double sa = Math.Sin((1 - f) * d) / Math.Sin(d), sb = Math.Sin(f * d) / Math.Sin(d);
            return ToCoordinate(new[] { sa * va[0] + sb * vb[0], sa * va[1] + sb * vb[1], sa * va[2] + sb * vb[2] });
        }

        /// <summary>Initial bearing in radians (clockwise from north) from a towards b.</summary>
        internal static double Bearing(Coordinate a, Coordinate b)
        {
            double la = a.Y * Math.PI / 180, lb = b.Y * Math.PI / 180, dl = (b.X - a.X) * Math.PI / 180;
            return Math.Atan2(Math.Sin(dl) * Math.Cos(lb), Math.Cos(la) * Math.Sin(lb) - Math.Sin(la) * Math.Cos(lb) * Math.Cos(dl));
        }

        /// <summary>The point reached from c after distance metres along the bearing; its longitude stays next to c's.</summary>
        internal static Coordinate Destination(Coordinate c, double bearing, double distance)
        {
            double lat = c.Y * Math.PI / 180, lon = c.X * Math.PI / 180, d = distance / EarthRadius;
            double lat2 = Math.Asin(Math.Sin(lat) * Math.Cos(d) + Math.Cos(lat) * Math.Sin(d) * Math.Cos(bearing));
            double lon2 = lon + Math.Atan2(Math.Sin(bearing) * Math.Sin(d) * Math.Cos(lat), Math.Cos(d) - Math.Sin(lat) * Math.Sin(lat2));
            return new Coordinate(lon2 * 180 / Math.PI, lat2 * 180 / Math.PI);
        }

        /// <summary>
        /// Signed area of a ring of great-circle edges on the unit sphere: the sum of the spherical
        /// triangles that each edge makes with the centre of the ring's vertices.
        /// </summary>
        internal static double RingExcess(Coordinate[] ring)
        {
            double[] o = new double[3];
            foreach (double[] v in ring.Select(ToVector))
                o = o.Zip(v, (x, y) => x + y).ToArray();
            o = Norm(o) < AngleTolerance ? ToVector(ring[0]) : Normalize(o);
            double sum = 0;
            for (int i = 1; i < ring.Length; ++i)
            {
                double[] a = ToVector(ring[i - 1]), b = ToVector(ring[i]);
                sum += 2 * Math.Atan2(Dot(o, Cross(a, b)), 1 + Dot(o, a) + Dot(a, b) + Dot(b, o));
            }
            return sum;
        }

        internal static double Unwrap(double lon, double reference)
        {
            while (lon - reference > 180) lon -= 360;
            while (lon - reference < -180) lon += 360;
            return lon;
        }

        internal static double NormalizeLongitude(double lon) => Unwrap(lon, 0);

        /// <summary>
        /// The shape in a lon/lat plane: each edge densified along its great circle and the
        /// longitudes of every line or ring made continuous. The points added on the edges are
        /// put into <paramref name="inserted"/> when it is given.
        /// </summary>
        internal static Geometry ToPlane(Geometry g, ISet<Coordinate> inserted = null)
        {
            return Transform(g, coords =>
            {
                var result = new List<Coordinate>();
                var added = new List<Coordinate>();
                for (int i = 0; i < coords.Length; ++i)
                {
                    if (i > 0)
                    {
                        Coordinate a = coords[i - 1], b = coords[i];
                        int steps = (int)Math.Ceiling(Angle(ToVector(a), ToVector(b)) * 180 / Math.PI / MaxStepDegrees);
                        for (int s = 1; s < steps; ++s)
                        {
                            result.Add(Interpolate(a, b, (double)s / steps));
                            added.Add(result[result.Count - 1]);
                        }
                    }
                    result.Add(coords[i].Copy());
                }
                for (int i = 1; i < result.Count; ++i)
                    result[i].X = Unwrap(result[i].X, result[i - 1].X);
                if (result.Count > 1 && coords[0].Equals2D(coords[coords.Length - 1]))
                    result[result.Count - 1] = result[0].Copy();
                if (inserted != null)
                    inserted.UnionWith(added);
                return result.ToArray();
            });
        }

        /// <summary>The lines without the inner points that <see cref="ToPlane"/> added, as the engine keeps only real vertices.</summary>
        internal static Geometry DropInserted(Geometry g, ISet<Coordinate> inserted)
        {
            if (g is GeometryCollection c && !(g is MultiPolygon))
                return g.Factory.BuildGeometry(Enumerable.Range(0, c.NumGeometries).Select(i => DropInserted(c.GetGeometryN(i), inserted)).ToList());
            if (!(g is LineString) || g is LinearRing)
                return g;
            Coordinate[] coords = g.Coordinates;
            return g.Factory.CreateLineString(coords.Where((p, i) => i == 0 || i == coords.Length - 1 || !inserted.Contains(p)).ToArray());
        }

        /// <summary>The shape moved east by dx degrees.</summary>
        internal static Geometry Shift(Geometry g, double dx)
        {
            return Transform(g, coords => coords.Select(c => { var n = c.Copy(); n.X += dx; return n; }).ToArray());
        }

        /// <summary>Longitudes brought back into [-180, 180].</summary>
        internal static Geometry FromPlane(Geometry g)
        {
            if (g.Coordinates.All(c => c.X >= -180 && c.X <= 180))
                return g;
            if (g.Dimension == Dimension.Point)
                return Transform(g, coords => coords.Select(c => { var n = c.Copy(); n.X = NormalizeLongitude(n.X); return n; }).ToArray());
            double center = g.EnvelopeInternal.Centre.X;
            return Shift(g, NormalizeLongitude(center) - center);
        }

        internal static Geometry Transform(Geometry g, Func<Coordinate[], Coordinate[]> f)
        {
            GeometryFactory factory = g.Factory;
            switch (g)
            {
                case Point p:
                    return p.IsEmpty ? (Geometry)p.Copy() : factory.CreatePoint(f(p.Coordinates)[0]);
                case LinearRing r:
                    return factory.CreateLinearRing(f(r.Coordinates));
                case LineString l:
                    return factory.CreateLineString(f(l.Coordinates));
                case Polygon poly:
                    return factory.CreatePolygon((LinearRing)Transform(poly.ExteriorRing, f),
                        poly.InteriorRings.Select(h => (LinearRing)Transform(h, f)).ToArray());
                case GeometryCollection c:
                    return factory.BuildGeometry(Enumerable.Range(0, c.NumGeometries).Select(i => Transform(c.GetGeometryN(i), f)).ToList());
                default:
                    return g.Copy();
            }
        }
    }
}
