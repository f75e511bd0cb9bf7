using System;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Utility.ASGeometry.Algorithms
{
    /// <summary>
    /// A planar point of the convex hull computation, ordered lexicographically (x, then y).
    /// </summary>
    [Serializable]
    public class HullPoint : ASPoint, IComparable<HullPoint>
    {
        public HullPoint(double x, double y) : base(x, y)
        {
        }

        public double X => Pos2D.X;
        public double Y => Pos2D.Y;

        /// <summary>
        /// Twice the signed area of the triangle p0, p1, p2: positive when p2 lies left of the
        /// line p0 -> p1, negative when right, 0 when on it (or when a point is missing).
        /// </summary>
        public static double Area2(HullPoint p0, HullPoint p1, HullPoint p2)
        {
            if (p0 is null || p1 is null || p2 is null)
                return 0.0;
            return (p1.X - p0.X) * (p2.Y - p0.Y) - (p2.X - p0.X) * (p1.Y - p0.Y);
        }

        public int CompareTo(HullPoint other)
        {
            if (other is null) return -1;
            int c = X.CompareTo(other.X);
            return c != 0 ? c : Y.CompareTo(other.Y);
        }
    }

    /// <summary>
    /// Sorting of hull points.
    /// </summary>
    public static class Polysort
    {
        /// <summary>
        /// Sorts lexicographically in place; empty slots go to the end.
        /// </summary>
        public static void Quicksort(HullPoint[] points)
        {
            Array.Sort(points, (a, b) => a is null ? (b is null ? 0 : 1) : a.CompareTo(b));
        }
    }
}
