/*
 * Holds a point on a sphere of a given radius in two forms at once, latitude/longitude in degrees
 * and Cartesian x, y, z, and derives one form from the other. The constructors and reset overloads
 * each take one form and compute the other. Degrees are turned into radians and projected as x =
 * r·cos(lon)·cos(lat), y = r·sin(lon)·cos(lat), z = r·sin(lat), while the Cartesian overloads
 * invert this with Asin and Atan2. Equality compares the stored lat, lon and radius, and the ==
 * and != operators also handle null references.
 */
using System;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;


namespace SelnoTix.Utility.ASGeometry.Shapes.Curve_shapes.Sphere_Helper_Classes {
    public class Point:IEquatable<Point>
        {
            /// <summary>
            /// The radius is kept only for equality and hashing, since both coordinate sets are
            /// computed when the point is built.
            /// </summary>
            private double lat, lon, x, y, z, m_Radius;

            public Point(double given_lat, double given_lon, double radius)
            {
                m_Radius = radius;
                lat = given_lat;
                lon = given_lon;
                double longitude = ASAngle.ConvertDegree2Radian(lon, false);
                double latitude = ASAngle.ConvertDegree2Radian(lat, false);
                // The cos(latitude) factor shrinks the horizontal circle toward the poles, so at
                // latitude 90 both x and y become 0 and z equals radius.
                x = radius * Math.Cos(longitude) * Math.Cos(latitude);
                y = radius * Math.Sin(longitude) * Math.Cos(latitude);
                z = radius * Math.Sin(latitude);
            }

            public Point(double given_x, double given_y, double given_z, double radius)
            {
                m_Radius = radius;
                x = given_x;
                y = given_y;
                z = given_z;
                // Asin needs z / radius in [-1, 1] and returns NaN outside that range or when
                // radius is 0. For example, x = 0, y = 0, z = radius gives Asin(1), which is
                // latitude 90.
                lat = ASAngle.ConvertRadian2Degree(Math.Asin(z / radius), true);
                // Atan2 returns a value in (-π, π], so the resulting longitude lies in (-180,
                // 180]; Atan2(0, 0) is 0, so a pole gets longitude 0.
                lon = ASAngle.ConvertRadian2Degree(Math.Atan2(y, x), true);
            }

            /// <summary>
            /// The setters change only their own field, so the other coordinate form is not
            /// recomputed.
            /// </summary>
            public double Lat {
                get { return lat; }
                set { lat = value; }
            }

            public double Lon {
                get { return lon; }
                set { lon = value; }
            }

            public double X {
                get { return x; }
                set { x = value; }
            }

            public double Y {
                get { return y; }
                set { y = value; }
            }

            public double Z {
                get { return z; }
                set { z = value; }
            }

            /// <summary>
            /// Reuses an existing instance instead of allocating a new one, recomputing every
            /// field.
            /// </summary>
            public void reset(double given_lat, double given_lon, double radius)
            {
                m_Radius = radius;
                lat = given_lat;
                lon = given_lon;
                double longitude = ASAngle.ConvertDegree2Radian(lon,true);
                double latitude = ASAngle.ConvertDegree2Radian(lat,true);
                x = radius * Math.Cos(longitude) * Math.Cos(latitude);
                y = radius * Math.Sin(longitude) * Math.Cos(latitude);
                z = radius * Math.Sin(latitude);
            }

            public void reset(double given_x, double given_y, double given_z, double radius)
            {
                m_Radius = radius;
                x = given_x;
                y = given_y;
                z = given_z;
                lat = ASAngle.ConvertRadian2Degree(Math.Asin(z / radius), true);
                lon = ASAngle.ConvertRadian2Degree(Math.Atan2(y, x), true);
            }

            public override string ToString()
            {
                return "Point: lat=" + Lat.ToString() + " lon=" + Lon.ToString() + " x=" + X.ToString() + " y=" + Y.ToString() + " z=" + Z.ToString();
            }

            public bool Equals(Point other)
            {
                // Only latitude, longitude and radius are compared, and with exact floating-point
                // equality.
                if (lat == other.lat && lon == other.lon && m_Radius == other.m_Radius)
                    return true;

                return false;
            }

            public static bool operator ==(Point p1, Point other)
            {
                // Two null references count as equal, while a null on only one side gives false
                // before Equals is called.
                if (ReferenceEquals(p1, null) && ReferenceEquals(other, null))
                {
                    return true;
                }
                else
                {
                    return (!ReferenceEquals(p1, null)) && (!ReferenceEquals(other, null)) && p1.Equals(other);
                }
            }

            public static bool operator !=(Point p1, Point other)
            {
                return !(p1 == other);
            }

            public override bool Equals(Object obj)
            {
                return obj is Point ? Equals(obj as Point) : false;
            }


            public override int GetHashCode()
            {
                // The sum is truncated toward zero by the long cast. For example, x + y + z +
                // radius = 3.7 becomes 3, then 3 % int.MaxValue = 3.
                return (int)(long)(x + y + z + m_Radius) % int.MaxValue;
            }
        }
    }
