/*
 * Exercises the everyday jobs of the geometry library on hand-worked numbers. These cover
 * splitting and formatting spherical coordinates, angle arithmetic, and planar and great-circle
 * segment crossings. They also cover polylines, WKT and SqlGeography import, bounding boxes across
 * the 180° meridian, convex hulls, the tile collection, and flat course and distance. Each test
 * builds its own values and shares only the Geo helper, which takes latitude before longitude,
 * while WKT and SqlGeography text give longitude first. A change in rounding, or in which side of
 * the date line a shape takes, shows up as a failed equality.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Linq;
using Microsoft.SqlServer.Types;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASGeometry.Algorithms;
using SelnoTix.Utility.ASGeometry.Algorithms.Intersection_Algorithms;
using SelnoTix.Utility.ASGeometry.Angle;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Distance;
using SelnoTix.Utility.ASGeometry.GeoUtils;
using SelnoTix.Utility.ASGeometry.GeoUtils.SpatialExtensions;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASGeometry.Primitives.Collections;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Utility.ASGeometry.Shapes.Surface_shapes;
using Xunit;

namespace SelnoTix.Tests.Geometry
{
    public class GeometryJobTests
    {
        /// <summary>
        /// Latitude first, longitude second; WKT strings in these tests list the same coordinates
        /// the other way round.
        /// </summary>
        static ASPoint Geo(double lat, double lon) => new ASPoint(new ASSphereCoord2D(lat, lon));

        [Fact]
        public void SphereCoordinateSplitsIntoHemisphereDegreesAndMinutes()
        {
            var c = new ASSphereCoord2D(50.5, -8.75);
            // 50.5° splits into 50° and 0.5 × 60 = 30'.
            Assert.Equal(('N', 50, 30), (c.LatitudeSymbol, c.LatitudeDegrees, c.LatitudeMinutes));
            // West of Greenwich the symbol gives the hemisphere, yet degrees and minutes keep the
            // negative sign: -8.75° becomes -8 and -45.
            Assert.Equal(('W', -8, -45), (c.LongitudeSymbol, c.LongitudeDegrees, c.LongitudeMinutes));
            c.Lat = 0;
            c.LongitudeAsDouble = 0;
            // Once both parts are set to zero, the equirectangular distance to the origin is zero.
            Assert.Equal(0, c.CalcEquirectangularDistance(new ASSphereCoord2D(0, 0)), 9);
            // A 2D coordinate is measured against a 3D one as if its z were 0: √(3² + 4² + 12²) =
            // √169 = 13.
            Assert.Equal(13.0, new ASCoord2D<double>(0, 0).CalcDistanceTo(new ASCoord3D<double>(3, 4, 12)), 9);
        }

        [Fact]
        public void AnglesAddInRadiansAndConvertWithRevolutions()
        {
            // The + and == operators work on the radian values, so 90° + 90° equals π.
            Assert.True(ASAngle.Angle090 + ASAngle.Angle090 == ASAngle.AnglePi);
            // 450° is stored as one revolution plus 90°, giving π/2 radians.
            Assert.Equal(Math.PI / 2, new ASAngle(450, AngleSystemType.Degree).Radian, 9);
            // 4 rad is 229.18°; with the flag set, the result is 229.18 − 360 = −130.82, checked
            // to one decimal.
            Assert.Equal(-130.8, ASAngle.ConvertRadian2Degree(4, true), 1);
        }

        [Fact]
        public void PointFromWktReadsLongitudeThenLatitude()
        {
            // WKT text lists longitude first, so "8.5 50.25" is longitude 8.5 and latitude 50.25.
            ASPoint p = ASPoint.FromWKT("8.5 50.25");
            Assert.Equal(50.25, p.SpherePos2D.Latitude);
            Assert.Equal(8.5, p.SpherePos2D.Longitude);
            // The distance from (3,4) to the origin is exactly 5, and IsCloseTo counts a distance
            // equal to the limit as close.
            Assert.True(new ASPoint(3, 4).IsCloseTo(new ASPoint(0, 0), 5));
            Assert.False(new ASPoint(3, 4).IsCloseTo(new ASPoint(0, 0), 4.9));
        }

        [Fact]
        public void GreatCircleArcsMeetPolewardOfTheRhumbLine()
        {
            // The arc between 10N 10W and 10N 10E bulges north: it crosses the prime meridian at
            // atan(tan 10° / cos 10°) = 10.151°N.
            var arc = new ASSegment(Geo(10, -10), Geo(10, 10));
            // The meridian segment runs from the equator to 20N, so it spans the 10.151N crossing
            // point.
            var meridian = new ASSegment(Geo(0, 0), Geo(20, 0));
            ASPoint hit = null;
            Assert.True(arc.Intersects(meridian, ref hit));
            Assert.Equal(10.151, hit.SpherePos2D.Latitude, 3);
            Assert.Equal(0.0, hit.SpherePos2D.Longitude, 6);
            // The arc is symmetric about longitude 0, so its halfway point is the same 10.151N
            // point where it crosses the meridian.
            Assert.Equal(10.151, arc.CalculateIntermediatePoint(0.5).SpherePos2D.Latitude, 3);
        }

        [Fact] // arc shape
        public void GreatCircleArcShapeMeasuresAndCrossesOnTheSphere()
        {
            // The same arc built as a shape from two sphere coordinates rather than from a segment
            // of points.
            var arc = new SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes.ASGreatCircleArc(new ASSphereCoord2D(10, -10), new ASSphereCoord2D(10, 10));
            ASPoint hit = null;
            Assert.True(arc.Intersects(new ASSegment(Geo(0, 0), Geo(20, 0)), ref hit));
            Assert.Equal(10.151, hit.SpherePos2D.Latitude, 3);
            // This meridian piece ends at the equator, south of the arc's lowest point at 10N, so
            // there is no crossing.
            Assert.False(arc.Intersects(new ASSegment(Geo(-20, 0), Geo(0, 0))));
            Assert.Equal(2189.8, arc.Length / 1000, 1); // 19.693° of arc on the mean earth radius
        }

        [Fact] // planar
        public void PlanarSegmentsCrossAtTheirParametricIntersection()
        {
            // On planar points the crossing follows from the parametric line equations; the two
            // diagonals of the 2 × 2 square meet at their midpoints (1,1).
            var a = new ASSegment(new ASPoint(0, 0), new ASPoint(2, 2));
            ASPoint hit = null;
            Assert.True(a.Intersects(new ASSegment(new ASPoint(0, 2), new ASPoint(2, 0)), ref hit));
            Assert.Equal((1.0, 1.0), (hit.Pos2D.X, hit.Pos2D.Y));
            // (3,0)–(4,0) lies beyond the end of the diagonal, so the segments do not meet, even
            // though their infinite lines would cross at the origin.
            Assert.False(a.Intersects(new ASSegment(new ASPoint(3, 0), new ASPoint(4, 0)), ref hit));
            // (0,1) lies above the line y = x and (1,0) below it, so IsLeftOf gives opposite
            // answers.
            Assert.True(a.IsLeftOf(new ASPoint(0, 1)) != a.IsLeftOf(new ASPoint(1, 0)));
        }

        [Fact] // distance
        public void ParallelSegmentsLieTheirSeparationApart()
        {
            var a = new ASSegment(new ASPoint(0, 0), new ASPoint(4, 0));
            Assert.Equal(3.0, a.ComputeDistance(new ASSegment(new ASPoint(0, 3), new ASPoint(4, 3))), 9);
            // The overload with the flag false gives the same 3 for two parallel segments 3 apart.
            Assert.Equal(3.0, a.ComputeDistance(new ASSegment(new ASPoint(0, 3), new ASPoint(4, 3)), false), 9);
        }

        [Fact]
        public void PolylineSplitsIntoLinesAndFindsItsCentre()
        {
            // The repeated point (4,0) makes a zero-length step, and it is not returned as a line,
            // so only two lines remain.
            var line = new ASPolyline(new[] { new ASPoint(0, 0), new ASPoint(4, 0), new ASPoint(4, 0), new ASPoint(4, 4) });
            Assert.Equal(2, line.GetLines().Count);
            // The length is 4 + 4 = 8; the zero-length step adds nothing.
            Assert.Equal(8.0, line.Length, 9);
            double radius = 0;
            ASPoint center = line.ComputeCenterPointAndRadius(ref radius);
            // (3,1) is the plain mean of the four listed points, duplicate included: x =
            // (0+4+4+4)/4, y = (0+0+0+4)/4.
            Assert.Equal((3.0, 1.0), (center.Pos2D.X, center.Pos2D.Y));
            // The segment at x = 2 runs from −1 to 1 and crosses the first line at y = 0.
            Assert.True(line.Intersects(new ASSegment(new ASPoint(2, -1), new ASPoint(2, 1))));
        }

        [Fact]
        public void MultiPolygonFromWktTellsInsideFromOutside()
        {
            ASSurfaceSet set = ASSurfaceSet.FromWKT("MULTIPOLYGON (((0 0, 10 0, 10 10, 0 10, 0 0)), ((20 20, 30 20, 30 30, 20 30, 20 20)))");
            // Each double-parenthesised group of the MULTIPOLYGON becomes its own surface.
            Assert.Equal(2, set.SurfaceList.Count);
            Assert.True(set.IsInside(Geo(5, 5)));
            Assert.True(set.IsInside(Geo(25, 25)));
            // Geo(15,15) falls in the gap between the squares covering 0–10 and 20–30.
            Assert.False(set.IsInside(Geo(15, 15)));
        }

        [Fact] // border crossings
        public void SegmentLeavingAPolygonCrossesItsBorderOnce()
        {
            ASSurface square = ASSurface.FromWKT("POLYGON ((0 0, 10 0, 10 10, 0 10, 0 0))");
            // The segment runs from the square's centre at 5N 5E to 5N 15E, so it leaves through
            // the eastern edge at longitude 10.
            var crossings = square.ComputeBorderIntersections(new ASSegment(Geo(5, 5), Geo(5, 15)), 1e-9).ToList();
            var p = Assert.IsType<ASPosition2D>(Assert.Single(crossings));
            Assert.Equal(10.0, p.SpherePos2D.Longitude, 6);
            // The great circle bulges north of the 5N parallel, so the crossing lies slightly
            // above 5.
            Assert.Equal(5.019, p.SpherePos2D.Latitude, 3); // great circle between 5N 5E and 5N 15E
        }

        [Fact]
        public void BoundingBoxAcrossTheDateLineHoldsPointsOnBothSides()
        {
            // The lower-left corner has the larger longitude, 170 against -170, which marks the
            // box as spanning the 180° meridian.
            var box = new ASBoundingBox(new ASSphereCoord2D(10, 170), new ASSphereCoord2D(20, -170));
            Assert.True(box.IsCrossing180);
            Assert.True(box.IsSphericalInside(new ASSphereCoord2D(15, 179), false));
            Assert.True(box.IsSphericalInside(new ASSphereCoord2D(15, -175), false));
            Assert.False(box.IsSphericalInside(new ASSphereCoord2D(15, 0), false));
            // A box from 175 to 178 lies inside the east half of the crossing box and therefore
            // intersects it.
            Assert.True(box.Intersects(new ASBoundingBox(new ASSphereCoord2D(12, 175), new ASSphereCoord2D(18, 178))));
        }

        [Fact] // setting the upper right
        public void NewUpperRightBelowTheBoxKeepsTheOldBottomAsTop()
        {
            var box = new ASBoundingBox(new ASSphereCoord2D(10, 10), new ASSphereCoord2D(20, 20));
            box.UpperRight = Geo(5, 30);
            // The new latitude 5 is below the old bottom 10, so the box is re-sorted: 5 becomes
            // the bottom and the old bottom 10 becomes the top; the left side keeps 10 and the
            // right side becomes 30.
            Assert.Equal((5.0, 10.0, 10.0, 30.0), (box.Bottom, box.Left, box.Top, box.Right));
        }

        [Fact] // cartesian corners: x grows to the right, y upwards
        public void CartesianUpperLeftHasTheSmallerXAndTheLargerY()
        {
            ICoordinate upperLeft = new ASCoord2D<double>(1, 5).GetUpperLeft(new ASCoord2D<double>(3, 2));
            ICoordinate lowerRight = new ASCoord2D<double>(1, 5).GetLowerRight(new ASCoord2D<double>(3, 2));
            // The upper-left corner takes the smaller x (1) and the larger y (5); the lower-right
            // corner takes the other two values.
            Assert.Equal((1.0, 5.0), (upperLeft.Vector2D.X, upperLeft.Vector2D.Y));
            Assert.Equal((3.0, 2.0), (lowerRight.Vector2D.X, lowerRight.Vector2D.Y));

            ICoordinate upperLeft3D = new ASCoord3D<double>(1, 5, 7).GetUpperLeft(new ASCoord3D<double>(3, 2, 4));
            ICoordinate lowerRight3D = new ASCoord3D<double>(1, 5, 7).GetLowerRight(new ASCoord3D<double>(3, 2, 4));
            // In 3D the upper-left corner also takes the larger z (7) and the lower-right corner
            // the smaller one (4).
            Assert.Equal((1.0, 5.0, 7.0), (upperLeft3D.Vector3D.X, upperLeft3D.Vector3D.Y, upperLeft3D.Vector3D.Z));
            Assert.Equal((3.0, 2.0, 4.0), (lowerRight3D.Vector3D.X, lowerRight3D.Vector3D.Y, lowerRight3D.Vector3D.Z));
        }

        [Fact]
        public void GeographyLineStringImportsAsPolyline()
        {
            var geo = SqlGeography.Parse(new SqlString("LINESTRING (8 50, 9 51, 10 52)"));
            // SqlGeography text is longitude first, so "8 50" imports as latitude 50, longitude 8.
            var line = Assert.IsType<ASPolyline>(Assert.Single(ASPolyline.FromGeography(geo)));
            Assert.Equal((50.0, 8.0), (line.FirstPoint.SpherePos2D.Latitude, line.FirstPoint.SpherePos2D.Longitude));
            Assert.Equal(3, line.Count);

            var two = SqlGeography.Parse(new SqlString("LINESTRING (8 50, 9 51)"));
            // A line of only two points is imported as a single ASSegment instead of a polyline.
            Assert.IsType<ASSegment>(Assert.Single(ASPolyline.FromGeography(two)));
        }

        [Fact]
        public void LineOverTheDateLineCrosses180AndOneOverGreenwichDoesNot()
        {
            // 170 to -170 is the short way across the date line, while -10 to 10 crosses Greenwich
            // instead.
            Assert.True(CrossingCalculator.IsGreatCircleLineCrossing180(new ASSphereCoord2D(0, 170), new ASSphereCoord2D(10, -170)));
            Assert.False(CrossingCalculator.IsGreatCircleLineCrossing180(new ASSphereCoord2D(0, -10), new ASSphereCoord2D(10, 10)));
            Assert.True(CrossingCalculator.IsGreatCircleLineCrossingMeridian(new ASSphereCoord2D(0, -10), new ASSphereCoord2D(10, 10), 0));
            // Consecutive longitudes 175 and -175 mark a line that crosses the 180° meridian.
            Assert.True(GeoUtils.IsCrossing180MeridianLine(new List<ISphericalCoordinate> { new ASSphereCoord2D(0, 175), new ASSphereCoord2D(0, -175) }));
            Assert.False(GeoUtils.IsCrossing180MeridianLine(new ASPolyline(new[] { Geo(0, 10), Geo(5, 20) })));
        }

        [Fact]
        public void CoordinatesAreWrittenIcaoAndUserNavStyle()
        {
            // In ICAO form, 50.5 becomes 50° 30' (5030N) and 8.75 becomes 8° 45' with three-digit
            // degrees (00845E).
            Assert.Equal("5030N00845E", new ASSphereCoord2D(50.5, 8.75).ToIcaoString());
            // When there are no minutes, they are left out, giving 52N and 010W.
            Assert.Equal("52N010W", new ASSphereCoord2D(52, -10).ToIcaoString());
            var c = new ASSphereCoord2D(51.823, -0.354);
            // 0.823° is 49.38', and 0.38' is 22.8", which rounds to 23, written after the colon.
            Assert.Equal("N51:49.23", c.LatitudeToFormatedString(ECoordinateFormat.USERNAV_Degree_Minute_Second));
            // 0.354° is 21.24', which the decimal-minute format shows as 21.2.
            Assert.Equal("W000:21.2", c.LongitudeToFormatedString(ECoordinateFormat.USERNAV_Degree_MinuteDecimal));
            // 21.24' leaves 0.24' = 14.4", rounded to 14"; the DMS longitude uses two-digit
            // degrees (W00), unlike the ICAO form.
            Assert.Equal("N51° 49' 23\" W00° 21' 14\"", c.ToDMSString());
        }

        [Fact]
        public void ConvexHullOfASquareWithInnerPointsIsTheSquare()
        {
            var set = new ASPositionSet();
            foreach (var (x, y) in new[] { (0, 0), (4, 0), (2, 2), (4, 4), (1, 3), (0, 4) })
                set.Add(new ASPosition2D(new ASPoint(x, y)));
            // The inner points (2,2) and (1,3) are not hull corners, so only the four square
            // corners remain.
            ASPolygon hull = set.ComputeConvexHull;
            Assert.Equal(4, hull.Boundary.Count);
            Assert.Equal(16.0, hull.ComputeArea, 9);
            Assert.DoesNotContain(hull.Boundary.PointSet, p => p.Pos2D.X == 2 && p.Pos2D.Y == 2);
        }

        [Fact] // repeated point
        public void HullSkipsARepeatedPoint()
        {
            var set = new ASPositionSet();
            var corner = new ASPosition2D(new ASPoint(4, 0));
            foreach (var p in new[] { new ASPosition2D(new ASPoint(0, 0)), corner, corner, new ASPosition2D(new ASPoint(4, 4)), new ASPosition2D(new ASPoint(0, 4)) })
                set.Add(p);
            // The corner added twice does not change the hull; the area stays 4 × 4 = 16.
            Assert.Equal(16.0, set.ComputeConvexHull.ComputeArea, 9);
        }

        [Fact]
        public void TileCollectionAddsEnumeratesAndRemovesPositions()
        {
            // Positions are spread over negative and large coordinates to check that each one is
            // counted and enumerated once.
            var tiles = new TileCollection<ASPosition>(100);
            var a = new ASPosition2D(new ASPoint(5, 7));
            var b = new ASPosition2D(new ASPoint(105, 7));
            var c = new ASPosition2D(new ASPoint(-30, 250));
            Assert.True(tiles.Add(a) && tiles.Add(b) && tiles.Add(c));
            Assert.Equal(3, tiles.PositionCount);
            var seen = new List<ASPosition>();
            foreach (ASPosition p in tiles)
                seen.Add(p);
            // Sets are compared, so the check ignores the order in which tiles are walked.
            Assert.Equal(new HashSet<ASPosition> { a, b, c }, new HashSet<ASPosition>(seen));
            Assert.True(tiles.Remove(b));
            Assert.Equal(2, tiles.PositionCount);
            // Clear reports success, and afterwards enumeration yields nothing.
            Assert.True(tiles.Clear());
            Assert.Empty(tiles);
        }

        [Fact]
        public void FlatCourseAndDistanceBetweenTwoVectors()
        {
            // A step along +y gives course 90, and a step along −x gives 180.
            Assert.Equal(90.0, AS2DCourseCalculator.CalculateCourse(new ASVector2(0, 0), new ASVector2(0, 10)), 6);
            Assert.Equal(180.0, AS2DCourseCalculator.CalculateCourse(new ASVector2(10, 5), new ASVector2(0, 5)), 6);
            // Identical points give course 0 instead of an undefined angle.
            Assert.Equal(0.0, AS2DCourseCalculator.CalculateCourse(new ASVector2(1, 1), new ASVector2(1, 1)));
            // A unit step in x gives a distance of 60.
            Assert.Equal(60.0, AS2DDistanceCalculator.CalculateDistance(new ASVector2(0, 0), new ASVector2(1, 0)), 6);
        }
    }
}
