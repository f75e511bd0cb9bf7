/*
 * Holds a list of surfaces and treats them as one two-dimensional shape. FromWKT parses
 * MULTIPOLYGON text, or GEOMETRYCOLLECTION text through FromGeomCollection. It cuts the text into
 * single POLYGON strings for ASPolygon.FromWKT and adds each result through AddSurface. Area,
 * boundary length, bounding box, center, distance and border intersections walk the member list
 * and combine each member's own result. IsInside, IsEnclosed and CanIntersect are true when any
 * member says so. ToWKTString writes the set back as MULTIPOLYGON text and accepts only ASPolygon
 * members.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using SelnoTix.Utility.ASGeometry.Shapes.Surface_shapes;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Utility.ASGeometry.Shapes
{
    [Serializable]
    public class ASSurfaceSet : ASSurface
    {
        private static Regex s_WKTSinglePolygonSpecification = new Regex(@"(?<Lon>([-+\.]|\d)+(E[+-]\d\d)?)\s+(?<Lat>([-+\.]|\d)+(E[-+]\d\d)?)");
        private static Regex s_WKTCoordinateSpecification = new Regex(@"(?<Ordinates>(([-+E\.]|\d)+\s+)+([-+E\.]|\d)+)\s*,\s*");
        /// <summary>
        /// Matches one polygon of a MULTIPOLYGON body: an outer pair of parentheses around a first
        /// ring (PolyPos) and any further comma-separated rings (PolyNeg). Each ring is
        /// parenthesized text with no nested parentheses.
        /// </summary>
        private static Regex s_WKTPolygonsSpecification = new Regex(@"\(\s*(?<PolyPos>\([^\(\)]+\))(,\s*(?<PolyNeg>\([^\(\)]+\)))*\)\s*");
        /// <summary>
        /// PolygonsSpecification is the text inside MULTIPOLYGON's outer parentheses; for
        /// "MULTIPOLYGON (((0 0, 1 0, 0 0)), ((2 2, 3 2, 2 2)))" it is "((0 0, 1 0, 0 0)), ((2 2, 3
        /// 2, 2 2))".
        /// </summary>
        private static Regex s_WKTMultiPolygonRepresentation = new Regex(@"MULTIPOLYGON\s+\(\s*(?<PolygonsSpecification>.+)\s*\)\s*\z");
        private static Regex s_WKTGeometryCollectionRepresentation = new Regex(@"GEOMETRYCOLLECTION\s+\((?<Geometries>.+)\)\s*\z");

        /// <summary>
        /// Member surfaces in the order they were added; every constructor creates the list, so it
        /// is not null inside the class.
        /// </summary>
        private List<ASSurface> m_SurfaceSet = null;

        public ASSurfaceSet()
        {
            m_SurfaceSet = new List<ASSurface>();
        }

        /// <summary>
        /// Both surfaces are added without checks, so a null argument is stored as given.
        /// </summary>
        public ASSurfaceSet(ASSurface surface1, ASSurface surface2)
        {
            m_SurfaceSet = new List<ASSurface>();

            m_SurfaceSet.Add(surface1);
            m_SurfaceSet.Add(surface2);
        }

        /// <summary>
        /// Always throws NotSupportedException.
        /// </summary>
        public static IEnumerable<ASShape> FromGeography(Microsoft.SqlServer.Types.SqlGeography geography)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Same as <see cref="ASPolyline.FromWKT"/> with the following additional rules:
        /// 1. No Z coordinate is supported (x,y,z)
        /// 2. No Range is supported ((0 0, 0 45 90))
        /// </summary>
        /// <param name="surfaceWKT">WKT String representing an ASSurfaceSet (MULTIPOLYGON...)</param>
        /// <returns>new ASSurfaceSet instance on success; throws on a malformed string</returns>
        public static ASSurfaceSet FromWKT(string surfaceWKT)
        {
            // Null, empty and whitespace-only input is rejected before any pattern matching.
            if (string.IsNullOrWhiteSpace(surfaceWKT))
                throw new ArgumentNullException("Illegal WKT string provided");

            // "MULTIPOLYGON EMPTY", with optional surrounding whitespace, yields a set with no
            // members; this is the text ToWKTString writes for an empty set.
            if (Regex.IsMatch(surfaceWKT, @"^\s*MULTIPOLYGON\s+EMPTY\s*\z"))
                return new ASSurfaceSet();

            // Text that does not match the MULTIPOLYGON form is tried as a GEOMETRYCOLLECTION; if
            // neither matches, an ArgumentException quoting the input is thrown.
            Match geomTypeMatch = s_WKTMultiPolygonRepresentation.Match(surfaceWKT);

            if (!geomTypeMatch.Success)
            {
                geomTypeMatch = s_WKTGeometryCollectionRepresentation.Match(surfaceWKT);

                if (geomTypeMatch.Success)
                {
                    return ASSurfaceSet.FromGeomCollection(geomTypeMatch.Groups["Geometries"].Value);
                }
                else
                {
                    throw new ArgumentException(
                        "Illegal type or malformed string provided to ASSurfaceSet parser '" + surfaceWKT + "'");
                }
            }

            string polygonSpec = geomTypeMatch.Groups["PolygonsSpecification"].Value;
            Match polygonMatch = s_WKTPolygonsSpecification.Match(polygonSpec);
            if (!polygonMatch.Success)
            {
                throw new ArgumentException(
                    "Malformed string provided to ASSurfaceSet parser '" + surfaceWKT + "'");
            }

            ASSurfaceSet multiPolygon = new ASSurfaceSet();
            // Each match is one polygon. Its PolyPos ring and any PolyNeg rings are rebuilt as
            // "POLYGON (...)" and passed to ASPolygon.FromWKT.
            do
            {
                // For the example above, the first match gives PolyPos "(0 0, 1 0, 0 0)" and no
                // PolyNeg, so ASPolygon.FromWKT receives "POLYGON ((0 0, 1 0, 0 0))"; NextMatch
                // then finds the second polygon.
                string polyPosSpec = polygonMatch.Groups["PolyPos"].Value;
                // With extra rings, a body "((a), (b))" is rebuilt as "POLYGON ((a), (b))",
                // keeping the ring order.
                foreach (Capture polyNeg in polygonMatch.Groups["PolyNeg"].Captures)
                    polyPosSpec += ", " + polyNeg.Value;
                ASSurface surface = ASPolygon.FromWKT(string.Format("POLYGON ({0})", polyPosSpec));

                if (surface != null)
                {
                    multiPolygon.AddSurface(surface);
                }
                else
                {
                    System.Diagnostics.Debugger.Break();
                }

                Match nextMatch = polygonMatch.NextMatch();
                polygonMatch = nextMatch;
            } while (polygonMatch.Success);
            
            return multiPolygon;
        }

        /// <summary>
        /// Collects every POLYGON entry first and every MULTIPOLYGON entry second, so members are
        /// grouped by type rather than kept in collection order. Other geometry types are ignored,
        /// and text with no matches gives an empty set.
        /// </summary>
        private static ASSurfaceSet FromGeomCollection(string geomCollection)
        {
            ASSurfaceSet surfaceSet = new ASSurfaceSet();

            // This pattern allows any whitespace, or none, after "POLYGON" and after each ring
            // comma.
            Regex polygonTypeRegex = new Regex(@"(?<PolygonDef>POLYGON\s*\(\([^\(\)]+\)(,\s*\([^\(\)]+\))*\))");
            // The pattern needs two opening parentheses right after "POLYGON", so it does not
            // match inside "MULTIPOLYGON (((", where a third parenthesis follows.
            Match polygonTypeMatch = polygonTypeRegex.Match(geomCollection);

            if (polygonTypeMatch.Success)
            {
                do
                {
                    ASSurface polygon = ASPolygon.FromWKT(polygonTypeMatch.Groups["PolygonDef"].Value);

                    if (polygon != null)
                    {
                        surfaceSet.AddSurface(polygon);
                    }

                    Match nextMatch = polygonTypeMatch.NextMatch();
                    polygonTypeMatch = nextMatch;
                } while (polygonTypeMatch.Success);
            }

            // Balances parentheses up to three levels deep, which covers entries of the form
            // MULTIPOLYGON (((ring))).
            Regex multiPolygonRegex = new Regex(@"(?<MultiPolygon>MULTIPOLYGON\s+(\((?:\((?:\([^\(\)]*\)|[^\(\)])*\)|[^\(\)])*\)))");
            polygonTypeMatch = multiPolygonRegex.Match(geomCollection);

            if (polygonTypeMatch.Success)
            {
                do
                {
                    // Each MULTIPOLYGON is parsed by a recursive call and added as one nested
                    // ASSurfaceSet member; it is not split into its polygons.
                    ASSurface polygon = ASSurfaceSet.FromWKT(polygonTypeMatch.Groups["MultiPolygon"].Value);

                    if (polygon != null)
                    {
                        surfaceSet.AddSurface(polygon);
                    }

                    Match nextMatch = polygonTypeMatch.NextMatch();
                    polygonTypeMatch = nextMatch;
                } while (polygonTypeMatch.Success);
            }

            return surfaceSet;
        }

        public override ShapeDimensionType ShapeDimension
        {
            get
            {
                return ShapeDimensionType.TwoDimension;
            }
        }

        public IList<ASSurface> SurfaceList
        {
            get
            {
                // Returns the internal list itself, so changes made through it change this set.
                return m_SurfaceSet;
            }
        }

        /// <summary>
        /// Adding another polygon to the polygon set.
        /// </summary>
        /// <param name="newSurface">Polygon to be added</param>
        /// <returns>Always returns true</returns>
        public bool AddSurface(ASSurface newSurface)
        {
            // There is no null or duplicate check; a surface added twice counts twice in the area
            // and length sums.
            m_SurfaceSet.Add(newSurface);

            return true;
        }

        /// <summary>
        /// Determines whether a point is within a polygon
        /// </summary>
        /// <param name="point">The point to be checked against.</param>
        /// <param name="tolerance">The tolerance to be used when checking if the point lies on the boundary of a polygon.</param>
        /// <returns>true if the point is within a polygon, false if not.</returns>
        public override bool IsInside(ASPoint point, double tolerance = double.Epsilon)
        {
            // PLINQ evaluates members concurrently, so each member's IsInside runs on worker
            // threads; an empty set returns false.
            return m_SurfaceSet.AsParallel().Any(s => s.IsInside(point, tolerance));
        }

        /// <summary>
        /// Determines whether a point is enclosed by a polygon
        /// </summary>
        /// <param name="point">The point to be checked against.</param>
        /// <param name="tolerance">The tolerance to be used when checking if the point lies on the boundary of a polygon.</param>
        /// <returns>true if the point is within a polygon, false if not.</returns>
        public override bool IsEnclosed(ASPoint point, double tolerance = double.Epsilon)
        {
            return m_SurfaceSet.AsParallel().Any(s => s.IsEnclosed(point, tolerance));
        }

        /// <summary>
        /// Returns the summed area of all surfaces in the set.
        /// </summary>
        public override double ComputeArea
        {
            get
            {
                // This is a plain sum of member areas: overlapping members are not subtracted, and
                // an empty set gives 0.
                double areaSize = 0.00;

                foreach (ASSurface surface in m_SurfaceSet)
                {
                    areaSize += surface.ComputeArea;
                }

                return areaSize;
            }
        }

        public override double ComputeBoundaryLength
        {
            get
            {
                double computedBoundaryLength = 0.00;

                foreach (ASSurface surface in m_SurfaceSet)
                {
                    computedBoundaryLength += surface.ComputeBoundaryLength;
                }

                return computedBoundaryLength;
            }
        }

        public override ASBoundingBox ComputeBoundingBox
        {
            get
            {
                // The first member's box seeds the result, and later members widen it through
                // their LowLeft and UpperRight corners. An empty set returns a default-constructed
                // ASBoundingBox.
                bool bFirst = true;
                ASBoundingBox bBox = new ASBoundingBox();

                foreach (var surface in m_SurfaceSet)
                {
                    if (bFirst)
                    {
                        bFirst = false;
                        bBox = surface.ComputeBoundingBox;
                    }
                    else
                    {
                        ASBoundingBox currBbox = surface.ComputeBoundingBox;

                        bBox.IncludePoint(currBbox.LowLeft);
                        bBox.IncludePoint(currBbox.UpperRight);
                    }
                }

                return bBox;
            }
        }

        public override ASPoint ComputeCenterPoint
        {
            get
            {
                // Each member's center is kept as 3D or 2D according to Is3DPoint, and the center
                // of that position set is returned.
                ASPositionSet centerPosSet = new ASPositionSet();

                foreach (ASSurface surface in m_SurfaceSet)
                {
                    ASPoint center = surface.ComputeCenterPoint;

                    if (center.Is3DPoint)
                        centerPosSet.Add(new ASPosition3D(center));
                    else
                        centerPosSet.Add(new ASPosition2D(center));
                }

                return centerPosSet.ComputeCenterPoint;
            }
        }

        public override double ComputeDistance(ASShape other, bool b3DDistance = true)
        {
            // Only center points are compared: the result is the smallest distance from any
            // member's center to the other shape's center. An empty set returns double.MaxValue.
            double dist = double.MaxValue;

            foreach (ASSurface surface in m_SurfaceSet)
            {
                double currDist = 0.00;
                if (b3DDistance)
                {
                    currDist = surface.ComputeCenterPoint.CalculateDistance(other.ComputeCenterPoint);
                }
                else
                {
                    currDist = surface.ComputeCenterPoint.Calculate2DDistance(other.ComputeCenterPoint);
                }

                if (currDist < dist)
                    dist = currDist;
            }

            return dist;
        }

        public override IEnumerable<ASShape> ComputeBorderIntersections(ASSegment segment, double tolerance = double.Epsilon)
        {
            // Results from all members are concatenated in member order, so a point on a border
            // shared by two members can appear once for each of them.
            List<ASShape> intersectionSet = new List<ASShape>();

            foreach (ASSurface surface in m_SurfaceSet)
            {
                intersectionSet.AddRange(surface.ComputeBorderIntersections(segment, tolerance));
            }

            return intersectionSet;
        }

        public override bool CanIntersect(ASSegment segment)
        {
            return m_SurfaceSet.AsParallel().Any(s => s.CanIntersect(segment));
        }

        public override string ToWKTString()
        {
            // Any non-polygon member, including a nested ASSurfaceSet created from a
            // GEOMETRYCOLLECTION, makes this throw NotSupportedException.
            if (m_SurfaceSet.AsParallel().Any(s => !(s is ASPolygon)))
                throw new NotSupportedException();

            StringBuilder polygonStrBuilder = new StringBuilder();

            StringBuilder multiPolygonStrBuilder = new StringBuilder();
            foreach (ASPolygon polygon in m_SurfaceSet.OfType<ASPolygon>())
            {
                polygonStrBuilder.Clear();

                polygonStrBuilder.EnsureCapacity(polygon.Boundary.PointSet.Count * 36);

                bool bFirstPoint = true;
                // Only Boundary.PointSet is written, as one comma-separated ring for each polygon.
                foreach (ASPoint point in polygon.Boundary.PointSet)
                {
                    if (bFirstPoint)
                        bFirstPoint = false;
                    else
                        polygonStrBuilder.Append(", ");

                    polygonStrBuilder.Append(point.Coordinate.ToWKTString());
                }

                // The first polygon is written as "((...))" and later ones as ", ((...))", so two
                // polygons give "MULTIPOLYGON (((p1)), ((p2)))".
                if (multiPolygonStrBuilder.Length == 0)
                {
                    multiPolygonStrBuilder.AppendFormat("(({0}))", polygonStrBuilder.ToString());
                }
                else
                {
                    multiPolygonStrBuilder.AppendFormat(", (({0}))", polygonStrBuilder.ToString());
                }
            }

            StringBuilder strBuilder = new StringBuilder(multiPolygonStrBuilder.Length + 32);
            // An empty set produces "MULTIPOLYGON EMPTY", which FromWKT reads back as an empty set.
            if (multiPolygonStrBuilder.Length == 0)
                strBuilder.Append("MULTIPOLYGON EMPTY");
            else
                strBuilder.AppendFormat("MULTIPOLYGON ({0})", multiPolygonStrBuilder.ToString());

            string polyStr = strBuilder.ToString();

            return polyStr;
        }

        public override double ComputeRadius
        {
            // Always throws NotSupportedException for a set.
            get { throw new NotSupportedException(); }
        }

        public override bool IsBoundarySpherical()
        {
            // Runs sequentially and is true if any member has a spherical boundary; an empty set
            // gives false.
            return m_SurfaceSet.Any(s => s.IsBoundarySpherical());
        }
    }
}
