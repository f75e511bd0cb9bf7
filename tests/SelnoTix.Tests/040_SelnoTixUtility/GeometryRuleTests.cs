/*
 * Checks the rules the geometry types keep at their edges. It covers which WKT text is refused and
 * what a mixed collection keeps. It also covers borders, the 180° meridian, degenerate point sets,
 * zero vectors, coordinate rounding and angle equality. Every test builds its own shapes, so no
 * state passes between them. The Geo helper takes latitude first, whereas WKT lists longitude
 * first, so "POLYGON ((0 0, 10 0, ...))" spans longitudes 0 to 10.
 */
using System;
using System.Linq;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASGeometry.Shapes.Surface_shapes;
using Xunit;

namespace SelnoTix.Tests.Geometry
{
    public class GeometryRuleTests
    {
        /// <summary>
        /// Builds a spherical point from latitude then longitude; ASPoint(x, y) gives a planar
        /// point, and the tests below show the two kinds cannot share a segment or a centre
        /// computation.
        /// </summary>
        static ASPoint Geo(double lat, double lon) => new ASPoint(new ASSphereCoord2D(lat, lon));

        [Fact]
        public void MalformedOrForeignWktIsRejected()
        {
            // Blank text counts as missing and raises ArgumentNullException rather than
            // ArgumentException.
            Assert.Throws<ArgumentNullException>(() => ASSurfaceSet.FromWKT("  "));
            Assert.Throws<ArgumentException>(() => ASSurfaceSet.FromWKT("POINT (1 2)"));
            Assert.Throws<ArgumentException>(() => ASPolygon.FromWKT("POLYGON 0 0, 1 1"));
            // Assert.Throws demands the exact type, so this passes only when plain Exception is
            // thrown, not a subclass of it.
            Assert.Throws<Exception>(() => ASPoint.FromWKT("north east"));
        }

        [Fact]
        public void GeometryCollectionKeepsItsPolygons()
        {
            ASSurfaceSet set = ASSurfaceSet.FromWKT("GEOMETRYCOLLECTION (POINT (50 50), POLYGON ((0 0, 10 0, 10 10, 0 10, 0 0)))");
            Assert.IsType<ASPolygon>(Assert.Single(set.SurfaceList));
            // The POINT member is dropped, so its location 50/50 lies outside the only kept
            // polygon, which covers 0 to 10.
            Assert.False(set.IsInside(Geo(50, 50)));
        }

        [Fact]
        public void BorderPointIsInsideButNotEnclosed()
        {
            var square = new ASPolygon(new ASPolyline(new[] { new ASPoint(0, 0), new ASPoint(4, 0), new ASPoint(4, 4), new ASPoint(0, 4) }));
            // A point on the right edge counts as inside within the 1e-9 tolerance but not as
            // enclosed, so IsEnclosed leaves the border out.
            Assert.True(square.IsInside(new ASPoint(4, 2), 1e-9));
            Assert.False(square.IsEnclosed(new ASPoint(4, 2), 1e-9));
            Assert.True(square.IsEnclosed(new ASPoint(1, 1)));
            Assert.False(square.IsInside(new ASPoint(5, 1)));
            // Four corners without a repeated first point still give 4 × 4 = 16, so the closing
            // edge is counted.
            Assert.Equal(16.0, square.ComputeBoundaryLength, 9);
        }

        [Fact]
        public void PolygonSpanningTheDateLineHoldsPointsAt180()
        {
            // Longitudes run from 170 to -170, so the box takes the 20° across the date line
            // rather than the 340° through Greenwich; 180 and -175 fall inside, 0 does not.
            ASSurface box = ASSurface.FromWKT("POLYGON ((170 -10, -170 -10, -170 10, 170 10, 170 -10))");
            Assert.True(box.IsInside(Geo(0, 180)));
            Assert.True(box.IsInside(Geo(5, -175)));
            Assert.False(box.IsInside(Geo(0, 0)));
        }

        [Fact]
        public void DegenerateOrMixedPointSetsGiveNoHullOrCentre()
        {
            var line = new ASPositionSet();
            foreach (var x in new[] { 0, 1, 2, 3 })
                line.Add(new ASPosition2D(new ASPoint(x, x)));
            // Four points on y = x enclose no area, and the hull comes back as null instead of a
            // thrown error.
            Assert.Null(line.ComputeConvexHull);

            var mixed = new ASPositionSet(new ASPosition2D(new ASPoint(1, 1)));
            mixed.Add(new ASPosition2D(Geo(1, 1)));
            // One planar and one spherical position have no common centre; an empty set fails with
            // the same exception type.
            Assert.Throws<ASGeometryException>(() => mixed.ComputeCenterPoint);
            Assert.Throws<ASGeometryException>(() => new ASPositionSet().ComputeCenterPoint);
        }

        [Fact]
        public void SegmentNeedsEndsOfOneKind()
        {
            Assert.Throws<ArgumentException>(() => new ASSegment(new ASPoint(0, 0), Geo(0, 0)));
        }

        [Fact]
        public void VectorErrorsUseTheResourceTexts()
        {
            var e = Assert.Throws<ASGeometryException>(() => ASVector2.Normalize(new ASVector2(0, 0)));
            // The zero vector cannot be normalized, and the wrapped inner exception carries the
            // resource text.
            Assert.Equal("Normalized vector returned (0, 0).", e.InnerException.Message);
            Assert.Throws<ASGeometryException>(() => new ASVector2(new double[] { 1, 2, 3 }));
            Assert.Throws<ASGeometryException>(() => ASVector2.Interpolate(new ASVector2(0, 0), new ASVector2(1, 1), 2));
        }

        [Fact]
        public void CircleBecomesPolygonOnlyOnTheSphere()
        {
            var circle = new ASCircle(Geo(50, 8), 60);
            ASPolygon polygon = circle.CreateApproximationPolygon(36);
            // 36 segments give 36 points, or 37 when the first point is repeated to close the
            // ring.
            Assert.InRange(polygon.Boundary.Count, 36, 37);
            // Each boundary point lies 60 from the centre, compared to whole units.
            Assert.All(polygon.Boundary.PointSet, p => Assert.Equal(60.0, Geo(50, 8).CalculateDistance(p), 0));
            Assert.True(polygon.IsInside(Geo(50, 8)));
            Assert.Throws<ArgumentOutOfRangeException>(() => circle.CreateApproximationPolygon(1));
            // The same approximation around a planar centre raises ArithmeticException.
            Assert.Throws<ArithmeticException>(() => new ASCircle(new ASPoint(0, 0), 1).CreateApproximationPolygon(8));
        }

        [Fact]
        public void TriangleKnowsWindingAndContainment()
        {
            var ccw = new ASTriangle(new ASPoint(0, 0), new ASPoint(4, 0), new ASPoint(0, 4));
            var cw = new ASTriangle(new ASPoint(0, 0), new ASPoint(0, 4), new ASPoint(4, 0));
            // (0,0) → (4,0) → (0,4) turns left with y upwards, so it is counterclockwise; swapping
            // the last two corners reverses it.
            Assert.False(ccw.IsClockwise());
            Assert.True(cw.IsClockwise());
            Assert.True(ccw.Contains(new ASPoint(1, 1)) && cw.Contains(new ASPoint(1, 1)));
            // (3,3) gives x + y = 6, beyond the hypotenuse x + y = 4.
            Assert.False(ccw.Contains(new ASPoint(3, 3)));
            // Collinear corners give zero area and are not well defined.
            Assert.False(new ASTriangle(new ASPoint(0, 0), new ASPoint(1, 1), new ASPoint(2, 2)).IsWellDefined());
        }

        [Fact]
        public void FormattingCarriesRoundedSecondsAndRejectsUnknownFormats()
        {
            var c = new ASSphereCoord2D(51.99999, 0.5);
            // 51.99999° is 51° 59' 59.964", which rounds to 60" and carries into 52° 00' 00"; 0.5°
            // becomes 30'.
            Assert.Equal("N52° 00' 00\" E00° 30' 00\"", c.ToDMSString());
            // An unset format yields the literal text NOTSET instead of an exception.
            Assert.Equal("NOTSET", c.ToFormatedString(ECoordinateFormat.NOTSET));
            Assert.Equal("N52:00.0", c.LatitudeToFormatedString(ECoordinateFormat.USERNAV_Degree_Minute_Second));
        }

        [Fact]
        public void AngleEqualityComparesUnwrappedValues()
        {
            IAngle full = new ASAngle(2 * Math.PI);
            // 2π is not wrapped to zero before comparing, so a full turn differs from AngleZero.
            Assert.False(ASAngle.AngleZero.Equals(full));
            // The cast picks the IAngle overload of Equals; 180° in radians matches π.
            Assert.True(new ASAngle(180, AngleSystemType.Degree).Equals((IAngle)ASAngle.AnglePi));
            // 200° lies between 180° and 270°, which GetQuadrant numbers 2.
            Assert.Equal(2, new ASAngle(200, AngleSystemType.Degree).GetQuadrant());
        }
    }
}
