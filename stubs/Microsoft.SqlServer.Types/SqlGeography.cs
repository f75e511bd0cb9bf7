// Stand-in for Microsoft.SqlServer.Types.SqlGeography (SQL Server's geography type; the real one
// needs a Windows-only native library). Only the members the suite calls. Shapes are held as
// NetTopologySuite geometries in lon/lat (X = longitude, Y = latitude); edges are great-circle
// arcs: lines meet where their arcs meet, lengths, distances and areas are in metres on a sphere
// of mean earth radius; polygon tests run on edges densified along their great circles.
// Simplifications: ring orientation is only read by EnvelopeAngle (a clockwise ring stands for the
// rest of the globe there, 180°) and turned by ReorientObject; the other tests take the smaller
// region. A Null or empty instance adds nothing in STUnion.
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Linq;
using System.Text.RegularExpressions;
using NetTopologySuite.Algorithm;
using NetTopologySuite.Geometries;
using NetTopologySuite.Geometries.Utilities;
using NetTopologySuite.IO;
using NetTopologySuite.Operation.Valid;

namespace Microsoft.SqlServer.Types
{
    [Serializable]
    public partial class SqlGeography
    {
        private static readonly GeometryFactory s_Factory = new GeometryFactory();
        private Geometry m_Geometry;

        /// <summary>A Null instance, as the real type gives for its default constructor.</summary>
        public SqlGeography()
        {
        }

        internal SqlGeography(Geometry geometry, int srid)
        {
            m_Geometry = geometry;
            STSrid = new SqlInt32(srid);
        }

        public static SqlGeography Null => new SqlGeography();

        public bool IsNull => m_Geometry == null;

        public SqlInt32 STSrid { get; set; }

        #region construction

        public static SqlGeography Parse(SqlString s)
        {
            return s.IsNull ? Null : STGeomFromText(new SqlChars(s), 4326);
        }

        public static SqlGeography STGeomFromText(SqlChars geographyTaggedText, int srid)
        {
            if (geographyTaggedText == null || geographyTaggedText.IsNull)
                return Null;
            Geometry geometry = new WKTReader(s_Factory.GeometryServices).Read(new string(geographyTaggedText.Value));
            foreach (Coordinate c in geometry.Coordinates)
            {
                if (Math.Abs(c.Y) > 90)
                    throw new FormatException("Latitude values must be between -90 and 90 degrees.");
            }
            return new SqlGeography(geometry, srid);
        }

        public static SqlGeography STLineFromText(SqlChars lineStringTaggedText, int srid) => typed(lineStringTaggedText, srid, "LineString");

        public static SqlGeography STPolyFromText(SqlChars polygonTaggedText, int srid) => typed(polygonTaggedText, srid, "Polygon");

        public static SqlGeography Point(double latitude, double longitude, int srid)
        {
            // Unlike STGeomFromText above, this stub makes no latitude range check here, while the
            // real SqlGeography.Point rejects latitudes beyond ±90 degrees with a FormatException.
            return new SqlGeography(s_Factory.CreatePoint(new Coordinate(longitude, latitude)), srid);
        }

        private static SqlGeography typed(SqlChars text, int srid, string type)
        {
            SqlGeography g = STGeomFromText(text, srid);
            if (!g.IsNull && g.m_Geometry.GeometryType != type)
                throw new FormatException("Expected a " + type + " but got " + g.m_Geometry.GeometryType);
            return g;
        }

        #endregion

        #region structure

        public SqlString STGeometryType() => IsNull ? SqlString.Null : new SqlString(m_Geometry.GeometryType);

        public SqlBoolean STIsEmpty() => IsNull ? SqlBoolean.Null : new SqlBoolean(m_Geometry.IsEmpty);

        public SqlInt32 STNumPoints() => IsNull ? SqlInt32.Null : new SqlInt32(m_Geometry.NumPoints);

        /// <summary>The n-th vertex (1-based, all parts and rings in order).</summary>
        public SqlGeography STPointN(int n)
        {
            if (IsNull || n < 1 || n > m_Geometry.NumPoints)
                return Null;
            return point(m_Geometry.Coordinates[n - 1]);
        }

        public SqlGeography STStartPoint() => STPointN(1);

        public SqlGeography STEndPoint() => IsNull ? Null : STPointN(m_Geometry.NumPoints);

        public SqlInt32 STNumGeometries() => IsNull ? SqlInt32.Null : new SqlInt32(m_Geometry.NumGeometries);

        public SqlGeography STGeometryN(int n)
        {
            if (IsNull || n < 1 || n > m_Geometry.NumGeometries)
                return Null;
            return new SqlGeography(m_Geometry.GetGeometryN(n - 1).Copy(), STSrid.Value);
        }

        public SqlInt32 NumRings()
        {
            if (IsNull)
                return SqlInt32.Null;
            return new SqlInt32(polygons().Sum(p => 1 + p.NumInteriorRings));
        }

        /// <summary>The n-th ring (1-based) as a line string.</summary>
        public SqlGeography RingN(int n)
        {
            List<LineString> rings = polygons().SelectMany(p => new[] { p.ExteriorRing }.Concat(p.InteriorRings)).ToList();
            if (IsNull || n < 1 || n > rings.Count)
                return Null;
            return new SqlGeography(s_Factory.CreateLineString(rings[n - 1].Coordinates), STSrid.Value);
        }

        public bool HasZ => !IsNull && m_Geometry.Coordinates.Any(c => !double.IsNaN(c.Z));

        public SqlDouble Lat => pointCoordinate() is Coordinate c ? new SqlDouble(c.Y) : SqlDouble.Null;

        public SqlDouble Long => pointCoordinate() is Coordinate c ? new SqlDouble(c.X) : SqlDouble.Null;

        public SqlDouble Z => pointCoordinate() is Coordinate c && !double.IsNaN(c.Z) ? new SqlDouble(c.Z) : SqlDouble.Null;

        #endregion

        #region validity

        public SqlBoolean STIsValid() => IsNull ? SqlBoolean.Null : new SqlBoolean(Spherical.ToPlane(m_Geometry).IsValid);

        public string IsValidDetailed()
        {
            if (IsNull)
                return null;
            TopologyValidationError error = new IsValidOp(Spherical.ToPlane(m_Geometry)).ValidationError;
            return error == null ? "24400: Valid" : "24404: Not valid because " + error.Message;
        }

        public SqlGeography MakeValid()
        {
            if (IsNull || STIsValid().Value)
                return this;
            return result(GeometryFixer.Fix(Spherical.ToPlane(m_Geometry)));
        }

        /// <summary>
        /// The polygons with their rings turned round.
        /// </summary>
        public SqlGeography ReorientObject()
        {
            if (IsNull)
                return Null;
            return new SqlGeography(Spherical.Transform(m_Geometry, c => m_Geometry.Dimension == Dimension.Surface ? Enumerable.Reverse(c).ToArray() : c), STSrid.Value);
        }

        #endregion

        #region measures

        /// <summary>Length of all lines (or ring boundaries) in metres.</summary>
        public SqlDouble STLength()
        {
            if (IsNull)
                return SqlDouble.Null;
            double length = 0;
            foreach (Coordinate[] line in lines(m_Geometry))
            {
                for (int i = 1; i < line.Length; ++i)
                    length += Spherical.Distance(line[i - 1], line[i]);
            }
            // Whenever the whole shape is a surface, this stub gives 0. The real type gives a
            // polygon's perimeter as its length, that is, the summed length of its rings.
            return new SqlDouble(m_Geometry.Dimension == Dimension.Surface ? 0 : length);
        }

        /// <summary>Area in square metres (spherical polygon area).</summary>
        public SqlDouble STArea()
        {
            if (IsNull)
                return SqlDouble.Null;
            double area = 0;
            foreach (Polygon p in polygons())
            {
                area += ringArea(p.ExteriorRing.Coordinates) - p.InteriorRings.Sum(h => ringArea(h.Coordinates));
            }
            return new SqlDouble(area);
        }

        /// <summary>Shortest great-circle distance in metres; 0 when the shapes meet.</summary>
        public SqlDouble STDistance(SqlGeography other)
        {
            if (IsNull || other == null || other.IsNull || STSrid != other.STSrid)
                return SqlDouble.Null;
            if (STIntersects(other).Value)
                return new SqlDouble(0);
            double min = double.MaxValue;
            foreach (Coordinate p in m_Geometry.Coordinates)
                min = Math.Min(min, distanceTo(p, other.m_Geometry));
            foreach (Coordinate p in other.m_Geometry.Coordinates)
                min = Math.Min(min, distanceTo(p, m_Geometry));
            return new SqlDouble(min);
        }

        /// <summary>
        /// Angle in degrees from the centre of the shape's vertices to the farthest vertex; 180
        /// for a polygon whose exterior ring runs clockwise (it then stands for the rest of the globe).
        /// </summary>
        public SqlDouble EnvelopeAngle()
        {
            if (IsNull)
                return SqlDouble.Null;
            if (polygons().Any(p => !Orientation.IsCCW(Spherical.ToPlane(p.ExteriorRing).Coordinates)))
                return new SqlDouble(180);
            double[] center = envelopeCenter();
            if (center == null)
                return new SqlDouble(180);
            return new SqlDouble(m_Geometry.Coordinates.Max(c => Spherical.Angle(center, Spherical.ToVector(c))) * 180 / Math.PI);
        }

        public SqlGeography EnvelopeCenter()
        {
            double[] center = IsNull ? null : envelopeCenter();
            return center == null ? Null : point(Spherical.ToCoordinate(center));
        }

        #endregion

        #region relations and overlays

        public SqlBoolean STIntersects(SqlGeography other)
        {
            if (IsNull || other == null || other.IsNull)
                return SqlBoolean.Null;
            if (isLinear(m_Geometry) && isLinear(other.m_Geometry))
                return new SqlBoolean(arcCrossings(other).Any() || touchesByVertex(other));
            if (m_Geometry.Dimension == Dimension.Point && other.m_Geometry.Dimension == Dimension.Curve)
                return new SqlBoolean(m_Geometry.Coordinates.Any(p => distanceTo(p, other.m_Geometry) < 0.01));
            if (other.m_Geometry.Dimension == Dimension.Point && m_Geometry.Dimension == Dimension.Curve)
                return other.STIntersects(this);
            Geometry a = Spherical.ToPlane(m_Geometry), b = Spherical.ToPlane(other.m_Geometry);
            return new SqlBoolean(shifts(a, b).Any(s => a.Intersects(s)));
        }

        public SqlBoolean STContains(SqlGeography other)
        {
            if (IsNull || other == null || other.IsNull)
                return SqlBoolean.Null;
            Geometry a = Spherical.ToPlane(m_Geometry), b = Spherical.ToPlane(other.m_Geometry);
            return new SqlBoolean(shifts(a, b).Any(s => a.Contains(s)));
        }

        public SqlGeography STIntersection(SqlGeography other)
        {
            if (IsNull || other == null || other.IsNull)
                return Null;
            if (isLinear(m_Geometry) && isLinear(other.m_Geometry))
            {
                List<Coordinate> crossings = arcCrossings(other).ToList();
                if (crossings.Count == 0)
                    return new SqlGeography(s_Factory.CreateGeometryCollection(), STSrid.Value);
                if (crossings.Count == 1)
                    return point(crossings[0]);
                return new SqlGeography(s_Factory.CreateMultiPointFromCoords(crossings.ToArray()), STSrid.Value);
            }
            var inserted = new HashSet<Coordinate>();
            Geometry a = Spherical.ToPlane(m_Geometry, inserted), b = Spherical.ToPlane(other.m_Geometry, inserted);
            Geometry union = null;
            foreach (Geometry s in shifts(a, b))
            {
                Geometry part = a.Intersection(s);
                union = union == null ? part : union.Union(part);
            }
            return lineResult(union ?? s_Factory.CreateGeometryCollection(), inserted);
        }

        public SqlGeography STUnion(SqlGeography other)
        {
            if (other == null || other.IsNull || other.m_Geometry.IsEmpty)
                return this;
            if (IsNull || m_Geometry.IsEmpty)
                return other;
            Geometry a = Spherical.ToPlane(m_Geometry), b = Spherical.ToPlane(other.m_Geometry);
            return result(a.Union(nearest(a, b)));
        }

        public SqlGeography STDifference(SqlGeography other)
        {
            if (IsNull || other == null || other.IsNull)
                return Null;
            var inserted = new HashSet<Coordinate>();
            Geometry a = Spherical.ToPlane(m_Geometry, inserted), b = Spherical.ToPlane(other.m_Geometry, inserted);
            foreach (Geometry s in shifts(a, b))
                a = a.Difference(s);
            return lineResult(a, inserted);
        }

        /// <summary>The area within the given distance in metres.</summary>
        public SqlGeography STBuffer(double distance)
        {
            if (IsNull)
                return Null;
            if (distance > 0)
            {
                // Circles of 72 points at the great-circle distance around every vertex, and
                // corridors of that width on both sides of every edge, joined with the shape.
                Geometry plane = Spherical.ToPlane(m_Geometry);
                var parts = Enumerable.Range(0, plane.NumGeometries).Select(plane.GetGeometryN).OfType<Polygon>().Cast<Geometry>().ToList();
                var paths = lines(plane).DefaultIfEmpty(plane.Coordinates);
                foreach (Coordinate[] path in paths)
                {
                    for (int i = 0; i < path.Length; ++i)
                    {
                        var ring = Enumerable.Range(0, 72).Select(k => Spherical.Destination(path[i], 2 * Math.PI * (72 - k) / 72, distance)).ToList();
                        ring.Add(ring[0].Copy());
                        parts.Add(s_Factory.CreatePolygon(ring.ToArray()));
                        if (i == 0)
                            continue;
                        double start = Spherical.Bearing(path[i - 1], path[i]), end = Spherical.Bearing(path[i], path[i - 1]) + Math.PI;
                        Coordinate a = Spherical.Destination(path[i - 1], start - Math.PI / 2, distance);
                        parts.Add(s_Factory.CreatePolygon(new[] { a, Spherical.Destination(path[i], end - Math.PI / 2, distance),
                            Spherical.Destination(path[i], end + Math.PI / 2, distance), Spherical.Destination(path[i - 1], start + Math.PI / 2, distance), a.Copy() }));
                    }
                }
                Geometry union = NetTopologySuite.Operation.Union.UnaryUnionOp.Union(parts);
                return result(Spherical.Transform(union, c => Orientation.IsCCW(c) ? c : Enumerable.Reverse(c).ToArray()));
            }
            // Zero and negative distances are applied to the lon/lat shape on the plane, with the
            // metres turned into degrees of arc. A degree of longitude therefore counts as much as
            // a degree of latitude here. The real type buffers on the earth's surface.
            double degrees = distance / Spherical.EarthRadius * 180 / Math.PI;
            return result(Spherical.ToPlane(m_Geometry).Buffer(degrees));
        }

        #endregion

        /// <summary>The shape as well-known text, "POINT (lon lat)" style.</summary>
        public override string ToString()
        {
            if (IsNull)
                return "Null";
            string text = new WKTWriter(HasZ ? 3 : 2).Write(m_Geometry);
            return Regex.Replace(text, @"^(\w+) Z\s*", "$1 ");
        }

        #region helpers

        private SqlGeography point(Coordinate c) => new SqlGeography(s_Factory.CreatePoint(c.Copy()), STSrid.IsNull ? 4326 : STSrid.Value);

        private SqlGeography result(Geometry planeGeometry) => new SqlGeography(Spherical.FromPlane(planeGeometry), STSrid.Value);

        private SqlGeography lineResult(Geometry planeGeometry, ISet<Coordinate> inserted) =>
            result(Spherical.DropInserted(planeGeometry, inserted));

        private Coordinate pointCoordinate() => !IsNull && m_Geometry is NetTopologySuite.Geometries.Point p && !p.IsEmpty ? p.Coordinate : null;

        private IEnumerable<Polygon> polygons() => IsNull ? Enumerable.Empty<Polygon>() :
            Enumerable.Range(0, m_Geometry.NumGeometries).Select(i => m_Geometry.GetGeometryN(i)).OfType<Polygon>();

        private static bool isLinear(Geometry g) => g is LineString || g is MultiLineString;

        private static IEnumerable<Coordinate[]> lines(Geometry g)
        {
            for (int i = 0; i < g.NumGeometries; ++i)
            {
                Geometry part = g.GetGeometryN(i);
                if (part is Polygon poly)
                {
                    yield return poly.ExteriorRing.Coordinates;
                    foreach (LineString hole in poly.InteriorRings)
                        yield return hole.Coordinates;
                }
                else if (part is LineString line)
                    yield return line.Coordinates;
            }
        }

        private IEnumerable<Coordinate> arcCrossings(SqlGeography other)
        {
            var found = new List<Coordinate>();
            foreach (Coordinate[] a in lines(m_Geometry))
                foreach (Coordinate[] b in lines(other.m_Geometry))
                    for (int i = 1; i < a.Length; ++i)
                        for (int j = 1; j < b.Length; ++j)
                            foreach (Coordinate c in Spherical.ArcIntersections(a[i - 1], a[i], b[j - 1], b[j]))
                                if (!found.Any(f => Spherical.Distance(f, c) < 0.01))
                                    found.Add(c);
            return found;
        }

        private bool touchesByVertex(SqlGeography other)
        {
            return m_Geometry.Coordinates.Any(p => distanceTo(p, other.m_Geometry) < 0.01) ||
                   other.m_Geometry.Coordinates.Any(p => distanceTo(p, m_Geometry) < 0.01);
        }

        /// <summary>Great-circle distance in metres from p to the nearest vertex or edge of g.</summary>
        private static double distanceTo(Coordinate p, Geometry g)
        {
            double min = double.MaxValue;
            foreach (Coordinate[] line in lines(g))
                for (int i = 1; i < line.Length; ++i)
                    min = Math.Min(min, Spherical.DistanceToArc(p, line[i - 1], line[i]));
            foreach (Coordinate c in g.Coordinates)
                min = Math.Min(min, Spherical.Distance(p, c));
            return min;
        }

        /// <summary>b and its copies one turn east and west, so shapes meet across 180°.</summary>
        private static IEnumerable<Geometry> shifts(Geometry a, Geometry b)
        {
            return new[] { 0.0, 360.0, -360.0 }.Select(dx => dx == 0 ? b : Spherical.Shift(b, dx))
                .Where(s => s.EnvelopeInternal.Intersects(a.EnvelopeInternal));
        }

        /// <summary>The copy of b (moved by whole turns) that lies closest to a.</summary>
        private static Geometry nearest(Geometry a, Geometry b)
        {
            double dx = Spherical.Unwrap(b.EnvelopeInternal.Centre.X, a.EnvelopeInternal.Centre.X) - b.EnvelopeInternal.Centre.X;
            return Spherical.Shift(b, dx);
        }

        private double[] envelopeCenter()
        {
            double[] sum = new double[3];
            foreach (Coordinate c in m_Geometry.Coordinates)
            {
                double[] v = Spherical.ToVector(c);
                for (int i = 0; i < 3; ++i) sum[i] += v[i];
            }
            double norm = Math.Sqrt(sum[0] * sum[0] + sum[1] * sum[1] + sum[2] * sum[2]);
            return norm < 1e-12 ? null : new[] { sum[0] / norm, sum[1] / norm, sum[2] / norm };
        }

        /// <summary>Area of a ring on the sphere (the smaller of both sides).</summary>
        private static double ringArea(Coordinate[] ring)
        {
            double area = Math.Abs(Spherical.RingExcess(ring)) * Spherical.EarthRadius * Spherical.EarthRadius;
            double globe = 4 * Math.PI * Spherical.EarthRadius * Spherical.EarthRadius;
            return Math.Min(area, globe - area);
        }

        #endregion
    }
}
