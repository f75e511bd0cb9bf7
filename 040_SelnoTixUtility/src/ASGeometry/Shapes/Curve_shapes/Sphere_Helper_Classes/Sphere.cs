/*
 * Base for the great-circle classes: holds the sphere radius, which defaults to 10, and provides
 * longitude wrapping and an orientation test on Cartesian points.
 */
using System;

namespace SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes.Sphere_Helper_Classes
{
    using SelnoTix.Utility.ASGeometry.Primitives.Angles;

    public class Sphere
    {
        /// <summary>
        /// Default radius given to every new Sphere, and so to every point the derived classes
        /// build.
        /// </summary>
        private static readonly double s_Ru_km = 10.0;
        private double m_Radius;

        public Sphere()
        {
            this.m_Radius = s_Ru_km;
        }

        public double Radius
        {
            get
            {
                return this.m_Radius;
            }
            set
            {
                this.m_Radius = value;
            }
        }

        /// <summary>
        /// Wraps into [-180, 180], with both ends kept as given; e.g. 190 becomes -170 and -540
        /// becomes -180.
        /// </summary>
        public static double normaliseLongitude(double lon)
        {
            while (lon < -180) lon += 360;
            while (lon > 180) lon -= 360;
            return lon;
        }

        /// <summary>
        /// Returns 1, CCW; -1, CW
        /// </summary>
        public int scalarTripleProductTest(Point given_point, Point start_point, Point end_point)
        {
            double _product;
            // Expands the determinant with rows given, start and end, i.e. given · (start × end).
            // Its sign tells which side of the plane through start, end and the origin the given
            // point lies on. A negative value returns -1; any other value, including exactly zero,
            // returns 1.
            _product = given_point.X * start_point.Y * end_point.Z + given_point.Z * start_point.X * end_point.Y + given_point.Y * start_point.Z * end_point.X - given_point.Z * start_point.Y * end_point.X - given_point.X * start_point.Z * end_point.Y - given_point.Y * start_point.X * end_point.Z;
            if (Math.Abs(_product) < double.NegativeInfinity)
            {
                return 0;
            }
            else
            if (_product < 0)
            {
                return -1;
            }
            else
                return 1;
        }

    }
}
