/*
 * Models a great circle on a sphere of size Radius through two latitude/longitude points, plus a
 * latitude interval used for bounding tests. Each constructor stores the two points in arc_point
 * and then calls init. init flags meridians, takes the plane normal a, b, c as the cross product
 * of the two points, marks the equator, and finds the circle's highest point through
 * computeInflection and computeInflectionPoint. IntersectsGreatCircle and IntersectsLatitude write
 * their results into intersect_point, which IntersectionPoint reads, so a read must follow a call
 * that returned true. LatRange keeps its bounds ordered and tests closed intervals.
 */
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using System;
using System.Linq;
namespace SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes.Sphere_Helper_Classes
{
    /// <summary>
    /// Radius comes from Sphere, so every point built here lies on a sphere of that radius. a, b, c
    /// and is_meridian are public so other circles and arcs can read them.
    /// </summary>
    public class GreatCircle : Sphere
    {
        /// <summary>
        /// Highest point of the circle: its Lat is the greatest latitude the circle reaches, and by
        /// symmetry the lowest latitude is its negation.
        /// </summary>
        protected Point inflection_point;
        protected Point[] arc_point = new Point[2];
        /// <summary>
        /// Holds the two antipodal results of the last intersection call; both entries are null
        /// after a call that returned false.
        /// </summary>
        protected Point[] intersect_point = new Point[2];
        /// <summary>
        /// Components of the plane normal p0 × p1. Its length is R² times the sine of the angle
        /// between the points, so it shrinks towards zero for nearly equal or nearly antipodal
        /// points.
        /// </summary>
        public double a;
        public double b;
        public double c;
        /// <summary>
        /// Set by init when the two longitudes are equal or exactly 180 apart, that is, when the
        /// circle runs through both poles.
        /// </summary>
        public bool is_meridian = false;
        /// <summary>
        /// Scratch values shared by computeInflection and IntersectsLatitude; each call overwrites
        /// them before use, so nothing carries over between calls.
        /// </summary>
        protected double planar_const;
        protected double sphere_const;
        protected double scale;
        protected double rad;
        protected double firstX;
        protected double secondX;
        protected double numerator;
        protected double denominator;
        protected double m;
        protected double n;
        protected double p;
        protected double q;
        protected double sqr_term;
        protected double lin_term;
        protected double const_term;
        protected double tmp_z;
        private double inflection_lat;

        /// <summary>
        /// Reached from GreatCircleArc's parameterless constructor. Both endpoints and both
        /// intersection slots start at latitude 0, longitude 0, and init is not run, so a, b, c and
        /// inflection_point stay unset.
        /// </summary>
        protected GreatCircle() 
        {
            // Radius already holds its value here because the Sphere constructor runs before this
            // body.
            arc_point = new[]
            {
                new Point( 0, 0, this.Radius),
                new Point( 0, 0, this.Radius) 
            };
            intersect_point = new[] 
            {
                new Point( 0, 0, this.Radius),
                new Point( 0, 0, this.Radius) 
            };
        }
        private int i;

        /// <summary>
        /// True when the normal points along the z axis, i.e. the circle is the equator;
        /// computeInflectionPoint then places the peak at latitude 0.
        /// </summary>
        private bool m_IsEquator;

        public GreatCircle(double given_lat0, double given_lon0, double given_lat1, double given_lon1)
        {
            this.arc_point[0] = new Point(given_lat0, given_lon0, this.Radius);
            this.arc_point[1] = new Point(given_lat1, given_lon1, this.Radius);
            init();
        }

        /// <summary>
        /// Expects two-element arrays. arc_point has two slots, so a longer given_lat throws
        /// IndexOutOfRangeException and a shorter one leaves a null endpoint; given_lon must be at
        /// least as long as given_lat.
        /// </summary>
        public GreatCircle(double[] given_lat, double[] given_lon)
        {
            for (this.i = 0; this.i < given_lat.Count(); this.i++)
            {
                this.arc_point[this.i] = new Point(given_lat[this.i], given_lon[this.i], this.Radius);
            }
            init();
        }

        public GreatCircle(ASGeometry.Coordinates.ASSphereCoord2D<double> start, ASGeometry.Coordinates.ASSphereCoord2D<double> end)
        {
            this.arc_point[0] = new Point(start.Latitude, start.Longitude, this.Radius);
            this.arc_point[1] = new Point(end.Latitude, end.Longitude, this.Radius);
            init();
        }

        /// <summary>
        /// Must run after both arc_point entries are set. It checks the pair, derives the normal
        /// and flags, and ends by computing the peak, which IntersectsLatitude and
        /// GreatCircleArc.init read.
        /// </summary>
        protected virtual void init()
        {

            // Two endpoints that compare equal with == do not fix a plane, so they raise
            // ArgumentException.
            if (this.arc_point[0] == this.arc_point[1])
            {
                throw new ArgumentException("Illegal parameters specified for GreatCircle instance");
            }
            // Flags a meridian when the longitudes are equal or differ by exactly 180 in either
            // order, e.g. 30 and 210, or -170 and 10. The comparison is exact, so 30 and
            // 30.0000001 do not count.
            if (!(arc_point[0].Lon != arc_point[1].Lon && arc_point[0].Lon != arc_point[1].Lon + 180) ||
                 arc_point[0].Lon + 180 == arc_point[1].Lon)
            {
                this.is_meridian = true;
            }
            // a * x + b * y + c * z = 0
            // normal of a plane containing the great circle. because,
            // (a, b, c) . (x, y, z) = 0
            // and O(0, 0, 0) is the origin of the 3D cartesian coordinate
            // > e.g., http://mathworld.wolfram.com/Plane.html

            this.a = arc_point[0].Y * arc_point[1].Z - arc_point[1].Y * arc_point[0].Z;
            this.b = arc_point[1].X * arc_point[0].Z - arc_point[0].X * arc_point[1].Z;
            this.c = arc_point[0].X * arc_point[1].Y - arc_point[1].X * arc_point[0].Y;

            // Components under 1e-12 are treated as zero. When all three are that small, the block
            // below scales them up before the equator test.
            bool abIsZero = Math.Abs(this.a) < 1e-12;
            bool bbIsZero = Math.Abs(this.b) < 1e-12;
            bool cbIsZero = Math.Abs(this.c) < 1e-12;

            if (abIsZero && bbIsZero && cbIsZero)
            {
                // Picks the smallest absolute rounded exponent among the non-zero components,
                // which belongs to the largest one, and multiplies all three by that power of ten.
                // Example: a = 2e-14 gives log10 ≈ -13.7, rounded to -14, so a, b and c are
                // multiplied by 1e14 and a becomes 2. One common factor leaves the plane
                // unchanged. If all three are exactly zero, rounder stays 0 and nothing changes.
                var rounder = 0.0;
                if (Math.Abs(this.a) > 0)
                {
                    rounder = Math.Abs(Math.Round(Math.Log10(Math.Abs(this.a))));
                }
                if (Math.Abs(this.b) > 0)
                {
                    var bRounder = Math.Abs(Math.Round(Math.Log10(Math.Abs(this.b))));
                    rounder = rounder == 0 ? bRounder : Math.Min(bRounder, rounder);
                }
                if (Math.Abs(this.c) > 0)
                {
                    var cRounder = Math.Abs(Math.Round(Math.Log10(Math.Abs(this.c))));
                    rounder = rounder == 0 ? cRounder : Math.Min(cRounder, rounder);
                }
                if (rounder != 0)
                {
                    rounder = Math.Pow(10, rounder);
                    this.a *= rounder;
                    this.b *= rounder;
                    this.c *= rounder;
                    abIsZero = Math.Abs(this.a) < 1e-12;
                    bbIsZero = Math.Abs(this.b) < 1e-12;
                    cbIsZero = Math.Abs(this.c) < 1e-12;
                }
            }

            if (abIsZero & bbIsZero)
            {
                m_IsEquator = true;
            }
            else
            {
                m_IsEquator = false;
            }
            computeInflection();
        }

        /// <summary>
        /// Replaces the estimate from computeInflection with the circle's highest point. tmpZ is
        /// R·sqrt(a²+b²)/|n|, the largest z that a plane through the origin with normal (a, b, c)
        /// reaches on the sphere; e.g. normal (1, 0, 0) gives R, the pole.
        /// </summary>
        private void computeInflectionPoint()
        {

            // Endpoints with the same latitude and longitude make the peak the point itself.
            if (arc_point[0].Lat == arc_point[1].Lat && arc_point[0].Lon == arc_point[1].Lon)
            {
                inflection_point = new Point(arc_point[0].Lat, arc_point[0].Lon, this.Radius);
                inflection_lat = inflection_point.Lat;
            }
            else
            {
                double tmpZ = Math.Sqrt((this.Radius * this.Radius * this.a * this.a + this.Radius * this.Radius * this.b * this.b) / (this.c * this.c + this.a * this.a + this.b * this.b));
                if (m_IsEquator)
                {
                    // The equator has no single peak, so latitude 0 is stored with longitude 180.
                    inflection_point = new Point(0, 180, this.Radius);
                    inflection_lat = inflection_point.Lat;
                }
                else
                {
                    // With a and b both below 10e-8, the x and y formulas below would divide by
                    // almost zero, so the estimate from computeInflection is kept.
                    if ((Math.Abs(this.a) + Math.Abs(this.b)) < 10e-8)
                    {
                        return;
                    }
                    // Both branches give the same point, x = -a·c·z/(a²+b²) and y = -b·c·z/(a²+b²)
                    // with z = tmpZ. They differ only in whether the algebra divides by a or by b,
                    // so a near-zero b is never the divisor. Here |a| is above zero because
                    // |a|+|b| passed the test above.
                    if (Math.Abs(this.b) < 10e-8)
                    {
                        this.inflection_point = new Point(((-this.c * tmpZ) - (-this.b * this.b * this.c * tmpZ / (this.a * this.a + this.b * this.b))) / this.a, -(this.b * this.c * tmpZ) / (this.a * this.a + this.b * this.b), tmpZ, this.Radius);
                        inflection_lat = inflection_point.Lat;
                    }
                    else
                    {
                        inflection_point = new Point(-this.a * this.c * tmpZ / (this.a * this.a + this.b * this.b), ((-this.c * tmpZ) + (this.a * this.a * this.c * tmpZ / (this.a * this.a + this.b * this.b))) / this.b, tmpZ, this.Radius);
                        inflection_lat = inflection_point.Lat;
                    }
                }
            }
        }

        /// <summary>
        /// Rounds the first intersection to two decimals, e.g. latitude 12.3456 becomes 12.35;
        /// Math.Round's default rounds exact halves to even. Reads intersect_point[0], which is
        /// null unless the last intersection call returned true.
        /// </summary>
        public ASGeometry.Coordinates.ASSphereCoord2D<double> IntersectionPoint
        {
            get
            {
                return new ASGeometry.Coordinates.ASSphereCoord2D<double>(
                    Math.Round( (double) (intersect_point[0].Lat * 100) ) / 100,
                    Math.Round( (double) (intersect_point[0].Lon * 100) ) / 100);
            }
        }
        private static double[] s_XAxisRotation = new double[] { };
        private static double[] s_YAxisRotation = new double[] { };
        private static double[] s_ZAxisRotation = new double[] { };
        /// <summary>
        /// Makes a first estimate of the peak, then calls computeInflectionPoint, which replaces it
        /// in all but one branch. rad is chosen so the built vector has length Radius: its squared
        /// length is tmp_z²·((-c - scale)² + b²c² + 1), which equals const_term.
        /// </summary>
        private void computeInflection()
        {
            this.denominator = this.a * this.a + this.b * this.b;
            this.scale = this.b * this.b * -this.c;
            // scale is zero whenever b is zero, so skipping the division then avoids 0/0 when a is
            // also zero.
            if (this.scale != 0)
                this.scale /= this.denominator;
            this.sqr_term = ((-this.c) - this.scale) * ((-this.c) - this.scale);
            this.lin_term = this.b * this.b * this.c * this.c + 1;
            this.const_term = this.Radius * this.Radius;


            this.rad = this.const_term / (this.sqr_term + this.lin_term);
            this.tmp_z = Math.Sqrt(this.rad);
            this.inflection_point = new Point(
                                                tmp_z * (-this.c - this.scale),
                                                -this.b * this.c * tmp_z,
                                                tmp_z,
                                                this.Radius
                                              );
            this.inflection_lat = this.inflection_point.Lat;

            computeInflectionPoint();
        }

        /// <summary>
        /// Two distinct great circles meet at two antipodal points, so any non-null other yields
        /// both crossings and true; only a null other returns false.
        /// </summary>
        public bool IntersectsGreatCircle(GreatCircle other)
        {
            this.intersect_point[0] = null;
            this.intersect_point[1] = null;
            if (other == null)
            {
                return false;
            }

            // A shared endpoint, compared with ==, is taken directly as the crossing. Its opposite
            // point is built by negating the latitude and moving the longitude by 180, e.g. 120
            // becomes -60 and 30 becomes 210.
            if (this.arc_point[0] == other.arc_point[0] || this.arc_point[0] == other.arc_point[1])
            {
                this.intersect_point[0] = this.arc_point[0];
                var lon = intersect_point[0].Lon;
                if (lon > 90)
                {
                    lon = lon - 180;
                }
                else
                {
                    lon = lon + 180;
                }
                this.intersect_point[1] = new Point(-intersect_point[0].Lat, lon, this.Radius);
                return true;
            }
            else
            if (this.arc_point[1] == other.arc_point[0] || this.arc_point[1] == other.arc_point[1])
            {
                // Same shortcut for this circle's second endpoint.
                this.intersect_point[0] = this.arc_point[1];
                var lon = intersect_point[0].Lon;
                if (lon > 90)
                {
                    lon = lon - 180;
                }
                else
                {
                    lon = lon + 180;
                }
                this.intersect_point[1] = new Point(-intersect_point[0].Lat, lon, this.Radius);
                return true;
            }
            string error = "";
            if (other.a == 0)
            {
                error = "other.a == 0";
            }
            else
            if (other.b == 0)
            {
                error = "other.b == 0";
            }
            else
            if (other.c == 0)
            {
                error = "other.c == 0";
            }

            if (this.a == 0)
            {
                error = "this.a == 0";
            }
            else
            if (this.b == 0)
            {
                error = "this.b == 0";
            }
            else
            if (this.c == 0)
            {
                error = "this.c == 0";
            }
            if (!string.IsNullOrEmpty(error))
            {
            }
            double lat1 = ASAngle.ConvertDegree2Radian(arc_point[0].Lat, true);
            double lon1 = ASAngle.ConvertDegree2Radian(arc_point[0].Lon, true);

            double lat2 = ASAngle.ConvertDegree2Radian(arc_point[1].Lat, true);
            double lon2 = ASAngle.ConvertDegree2Radian(arc_point[1].Lon, true);

            #region this arc p
            // p is a normal of this circle's plane: the cross product of the two endpoint unit
            // vectors, written with half-sums and half-differences of the angles.
            double px = Math.Sin(lat1 - lat2) * Math.Sin((lon1 + lon2) / 2.0) * Math.Cos((lon1 - lon2) / 2.0) - Math.Sin(lat1 + lat2) * Math.Cos((lon1 + lon2) / 2.0) * Math.Sin((lon1 - lon2) / 2.0);
            double py = Math.Sin(lat1 - lat2) * Math.Cos((lon1 + lon2) / 2.0) * Math.Cos((lon1 - lon2) / 2.0) + Math.Sin(lat1 + lat2) * Math.Sin((lon1 + lon2) / 2.0) * Math.Sin((lon1 - lon2) / 2.0);
            double pz = Math.Cos(lat1) * Math.Cos(lat2) * Math.Sin(lon1 - lon2);
            #endregion

            lat1 = ASAngle.ConvertDegree2Radian(other.arc_point[0].Lat, true);
            lon1 = ASAngle.ConvertDegree2Radian(other.arc_point[0].Lon, true);

            lat2 = ASAngle.ConvertDegree2Radian(other.arc_point[1].Lat, true);
            lon2 = ASAngle.ConvertDegree2Radian(other.arc_point[1].Lon, true);

            #region other arc q
            // q is the same construction for the other circle's endpoints.
            double qx = Math.Sin(lat1 - lat2) * Math.Sin((lon1 + lon2) / 2.0) * Math.Cos((lon1 - lon2) / 2.0) - Math.Sin(lat1 + lat2) * Math.Cos((lon1 + lon2) / 2.0) * Math.Sin((lon1 - lon2) / 2.0);
            double qy = Math.Sin(lat1 - lat2) * Math.Cos((lon1 + lon2) / 2.0) * Math.Cos((lon1 - lon2) / 2.0) + Math.Sin(lat1 + lat2) * Math.Sin((lon1 + lon2) / 2.0) * Math.Sin((lon1 - lon2) / 2.0);
            double qz = Math.Cos(lat1) * Math.Cos(lat2) * Math.Sin(lon1 - lon2);
            #endregion

            // Coincident or antipodal endpoints give a zero length here, and the divisions below
            // then produce NaN components.
            double p_size = Math.Sqrt(px * px + py * py + pz * pz);
            double q_size = Math.Sqrt(qx * qx + qy * qy + qz * qz);

            double unit_px = px / p_size;
            double unit_py = py / p_size;
            double unit_pz = pz / p_size;

            double unit_qx = qx / q_size;
            double unit_qy = qy / q_size;
            double unit_qz = qz / q_size;

            // The cross product of the two unit normals lies in both planes, so it points at one
            // crossing. Identical planes give a zero vector, and Math.Atan2(0, 0) is 0, so the
            // crossing then reads as latitude 0, longitude 0.
            double aftercrossX = unit_py * unit_qz - unit_qy * unit_pz;
            double aftercrossY = unit_pz * unit_qx - unit_qz * unit_px;
            double aftercrossZ = unit_px * unit_qy - unit_qx * unit_py;

            double lat3 = Math.Atan2(aftercrossZ, Math.Sqrt(aftercrossX * aftercrossX + aftercrossY * aftercrossY));
            double lon3 = Math.Atan2(-aftercrossY, aftercrossX);
            double final_lat = ASAngle.ConvertRadian2Degree(lat3, true);
            double final_lon = ASAngle.ConvertRadian2Degree(lon3, true);
            this.intersect_point[0] = new Point(final_lat, final_lon, Radius);
            // The second crossing is the antipode. Its longitude is not normalised, so it can
            // exceed 180, e.g. 120 gives 300.
            this.intersect_point[1] = new Point(-final_lat, final_lon + 180, Radius);
            return true;

        }

        /// <summary>
        /// Finds where the circle meets a parallel by solving a·x + b·y = -c·z together with x² +
        /// y² = R² - z², where z = R·sin(latitude). Example: R 10, latitude 30 and normal (1, 0, 0)
        /// give z 5, planar_const 0, sphere_const 75 and rad √75 ≈ 8.66, so the points are (0,
        /// 8.66, 5) and (0, -8.66, 5).
        /// </summary>
        public bool IntersectsLatitude(double latitude)
        {
            this.intersect_point[0] = null;
            this.intersect_point[1] = null;
            // A parallel farther from the equator than the peak latitude is never reached, so the
            // call stops before solving.
            if (Math.Abs(latitude) > inflection_point.Lat)
                return false;
            double tmpLat = this.Radius * Math.Sin(new ASAngle(latitude, AngleSystemType.Degree).Radian);
            this.planar_const = -this.c * tmpLat;
            this.sphere_const = this.Radius * this.Radius - tmpLat * tmpLat;

            this.scale = this.a * this.a + this.b * this.b;
            this.rad = this.sphere_const * this.a * this.a + this.sphere_const * this.b * this.b - this.planar_const * this.planar_const;
            // A negative discriminant means the line a·x + b·y = planar_const misses the circle of
            // radius √sphere_const, so there is no crossing.
            if (this.rad < 0)
            {
                return false;
            }

            this.rad = Math.Sqrt(this.rad);

            this.firstX = this.b * this.b * this.planar_const / this.scale;
            this.secondX = this.a * this.b * this.rad / this.scale;


            // y is (b·planar_const ± a·√rad)/(a²+b²) and x is (planar_const - b·y)/a, which the
            // firstX and secondX terms expand; x divides by a.
            this.intersect_point[0] = new Point(((this.planar_const - this.firstX - this.secondX) / this.a), ((this.b * this.planar_const + this.a * this.rad) / this.scale), tmpLat, this.Radius);
            this.intersect_point[1] = new Point(((this.planar_const - this.firstX + this.secondX) / this.a), ((this.b * this.planar_const - this.a * this.rad) / this.scale), tmpLat, this.Radius);

            return true;
        }
    }

    /// <summary>
    /// Latitude interval whose constructor orders the two values, so Min ≤ Max holds after
    /// construction; the setters do not re-check it.
    /// </summary>
    public class LatRange : AngleRange
    {
        public LatRange(double p1, double p2) : base(Math.Min(p1, p2), Math.Max(p1, p2))
        {
        }
        public double Max
        {
            get
            {
                return this.endAngle;
            }
            set
            {
                this.endAngle = value;
            }
        }
        public double Min
        {
            get
            {
                return this.startAngle;
            }
            set
            {
                this.startAngle = value;
            }
        }

        /// <summary>
        /// A span of 180 or more covers every latitude from -90 to 90, so it overlaps any range.
        /// Otherwise two closed intervals overlap when an end of one lies inside the other, and
        /// touching ends count, e.g. [10, 20] and [20, 30].
        /// </summary>
        public override bool Overlaps(LatRange other_range)
        {
            if (other_range == null)
            {
                return false;
            }

            if (this.Max - this.Min >= 180)
            {
                return true;
            }

            if (other_range.Max - other_range.Min >= 180)
            {
                return true;
            }

            if ((this.Min <= other_range.Min && other_range.Min <= this.Max) ||
                  (this.Min <= other_range.Max && other_range.Max <= this.Max) ||
                  (other_range.Min <= this.Min && this.Min <= other_range.Max) ||
                  (other_range.Min <= this.Max && this.Max <= other_range.Max))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Both bounds are inclusive.
        /// </summary>
        public override bool Contains(double lat)
        {
            return (this.Min <= lat && lat <= this.Max);
        }
    }
}
