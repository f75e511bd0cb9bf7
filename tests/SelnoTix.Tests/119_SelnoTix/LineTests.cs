using System;
using SelnoTix.Legacy.Navigation;
using Xunit;

namespace SelnoTix.Tests.Line119
{
    public class LineTests
    {
        private static SelnoTix.Line L(double lat1, double lon1, double lat2, double lon2)
        {
            return new SelnoTix.Line(new clsPosition(lat1, lon1), new clsPosition(lat2, lon2));
        }

        // Corners, length and angle against the x (latitude) axis.
        [Fact]
        public void SegmentGivesCornersLengthAndAngle()
        {
            var line = L(5, 2, 3, 7);
            Assert.Equal(3f, line.LowerLeft.Latitude);
            Assert.Equal(2f, line.LowerLeft.Longitude);
            Assert.Equal(5f, line.UpperRight.Latitude);
            Assert.Equal(7f, line.UpperRight.Longitude);
            Assert.Equal(5, L(0, 0, 3, 4).Length, 6);
            Assert.Equal(Math.PI / 2, L(0, 0, 0, 10).Angle, 6);
        }

        [Fact]
        public void SameEndObjectOrMissingEndThrows()
        {
            var p = new clsPosition(1, 1);
            Assert.Throws<Exception>(() => new SelnoTix.Line(p, p));
            Assert.Throws<Exception>(() => new SelnoTix.Line().Length);
        }

        // Crossing segments meet at their common point; parallel ones do not.
        [Fact]
        public void CrossingSegmentsGiveTheirIntersection()
        {
            var a = L(0, 0, 10, 10);
            var b = L(0, 10, 10, 0);
            Assert.True(a.Intersects(b));
            clsPosition hit = null;
            Assert.True(a.GetIntersectionPoint(b, ref hit));
            Assert.Equal(5f, hit.Latitude);
            Assert.Equal(5f, hit.Longitude);
            Assert.False(a.GetIntersectionPoint(L(1, 0, 11, 10), ref hit));
            Assert.False(a.Intersects(L(20, 0, 30, -5)));
        }

        [Fact]
        public void TouchingEndCountsAsIntersection()
        {
            Assert.True(L(0, 0, 5, 5).Intersects(L(5, 5, 9, 0)));
            // On one line: they meet where they overlap, not across a gap.
            Assert.True(L(0, 0, 2, 2).Intersects(L(1, 1, 3, 3)));
            Assert.False(L(0, 0, 1, 1).Intersects(L(2, 2, 3, 3)));
            // An end on the segment up to the rounding of its coordinates.
            Assert.True(L(0, 0, 0.3, 0.9).Intersects(L(0.1, 0.3, -0.9, 0.8)));
        }

        // Colinear means on the same line, in either direction.
        [Fact]
        public void SameDirectionIsColinear()
        {
            Assert.True(L(0, 0, 1, 1).IsColinear(L(5, 5, 6, 6)));
            Assert.False(L(0, 0, 1, 1).IsColinear(L(0, 0, 1, 2)));
            Assert.True(L(0, 0, 1, 1).IsColinear(L(3, 3, 2, 2)));
            Assert.False(L(0, 0, 1, 1).IsColinear(L(5, 7, 6, 8)));
        }
    }
}
