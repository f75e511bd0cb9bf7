using System;
using System.Text.RegularExpressions;
using System.Globalization;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;

namespace SelnoTix.Utility.ASGeometry.Primitives
{
    /// <summary>
    /// The static regex and origin fields are never serialized. The runtime type of m_Coordinate
    /// must itself be serializable.
    /// </summary>
    [Serializable]
    public class ASPoint
    {
        #region Constructors

        public ASPoint()
        {
            // The virtual factory runs before any derived constructor body, so an override must
            // not depend on fields set by a derived constructor.
            m_Coordinate = getDefaultCoordinate();
        }

        /// <summary>
        /// A call with no arguments binds to the parameterless constructor, not to this one. So new
        /// ASPoint() gets the default coordinate, while new ASPoint(1) gets a 2D point at (1,0).
        /// </summary>
        public ASPoint(double xCoord = 0, double yCoord = 0)
        {
            m_Coordinate = getCoordinate(xCoord, yCoord);
        }

        public ASPoint(ICoordinate coordinate)
        {
            if (coordinate == null)
            {
                throw new ASGeometryException(new ArgumentNullException(), "", SeverityLevel.ERROR);
            }
            m_Coordinate = coordinate;
        }

        public ASPoint(double xCoord, double yCoord, double zCoord)
        {
            m_Coordinate = getCoordinate(xCoord, yCoord, zCoord);
        }

        public ASPoint(ASPoint other)
        {
            // This assigns the same ICoordinate reference the other point holds. A null argument
            // throws NullReferenceException.
            m_Coordinate = other.m_Coordinate;
        }

        public static ASPoint FromWKT(string ordinates)
        {
            // The pattern is not anchored, so the first matching run of numbers anywhere in the
            // input is used. That means both "POINT (10.5 59.9)" and the bare "10.5 59.9" are
            // accepted, and any text after the match is ignored.
            Match match = s_WKTOrdinatesSpecification.Match(ordinates);
            if (!match.Success)
            {
                // Both parse failures throw a plain Exception rather than ASGeometryException, so
                // callers must catch Exception to handle bad input.
                throw new Exception("Illegal ordinate specification");
            }
            // The first number in the text is captured as longitude and the second as latitude. So
            // "POINT (10.5 59.9 120.8)" gives latitude 59.9, longitude 10.5 and elevation 120.8.
            string lat = match.Groups["Lat"].Value;
            string lon = match.Groups["Lon"].Value;
            string elev = match.Groups["Elev"].Value;
            double latitude, longitude;
            double elevation;
            NumberStyles style = NumberStyles.Number;
            // The en-US culture fixes the decimal separator to a dot, whatever the thread's
            // current culture is.
            CultureInfo provider = CultureInfo.CreateSpecificCulture("en-US");
            if (string.IsNullOrWhiteSpace(lat) || string.IsNullOrWhiteSpace(lon) ||
                !double.TryParse(lat, style, provider, out latitude) || !double.TryParse(lon, style, provider, out longitude))
            {
                throw new Exception("Illegal coordinate type specified");
            }
            // A missing or unparsable elevation does not fail the call. It gives a 2D spherical
            // point instead of a 3D one.
            if (string.IsNullOrWhiteSpace(elev) || !double.TryParse(elev, style, provider, out elevation))
            {
                return new ASPoint(new ASSphereCoord2D(latitude, longitude));
            }
            // The (int) cast truncates toward zero, so an elevation of 120.8 is stored as 120 and
            // one of -0.5 as 0.
            return new ASPoint(new ASSphereCoord3D(latitude, longitude, (int)elevation));
        }
        #endregion

        #region Properties

        public static ICartesianCoordinate Origo
        {
            get { return s_Origo; }
        }
        public bool Is3DPoint
        {
            get { return m_Coordinate.Is3DCoordinate; }
        }

        public bool IsCartesian
        {
            get { return m_Coordinate.IsCartesian; }
        }

        public bool IsSpherical
        {
            get { return m_Coordinate.IsSpherical; }
        }
        #endregion

        #region Public methods

        public bool IsCloseTo(ASPoint other, double tolerance = 0)
        {
            // With the default tolerance of 0, only a distance of exactly 0 counts as close.
            return CalculateDistance(other) <= tolerance;
        }
        #endregion

        #region Getters and setters

        #region Cartesian coordinate system

        public ICoordinate Coordinate
        {
            get { return m_Coordinate; }
            set
            {
                if (value == null)
                {
                    throw new ASGeometryException(new NullReferenceException(), "", SeverityLevel.ERROR);
                }
                m_Coordinate = value;
            }
        }

        public ASCoord2D<double> Pos2D
        {
            get
            {
                // The check uses the exact runtime type. Any other coordinate type yields a new
                // object, and changes made to that object do not reach this point.
                if (m_Coordinate.GetType() == typeof(ASCoord2D<double>))
                {
                    return (ASCoord2D<double>)m_Coordinate;
                }
                return new ASCoord2D<double>(m_Coordinate.Vector2D.X, m_Coordinate.Vector2D.Y);
            }
            // The value is stored as given, so setting it switches the point to a 2D cartesian
            // coordinate of that type, whatever the point held before.
            set { m_Coordinate = value; }
        }

        public ASCoord2D<long> Pos2D_i
        {
            get
            {
                if (m_Coordinate.GetType() == typeof(ASCoord2D<long>))
                {
                    return (ASCoord2D<long>)m_Coordinate;
                }
                // Casting to long truncates toward zero, so 3.9 becomes 3 and -3.9 becomes -3.
                return new ASCoord2D<long>((long)m_Coordinate.Vector2D.X, (long)m_Coordinate.Vector2D.Y);
            }
            set { m_Coordinate = value; }
        }

        public ASCoord3D<double> Pos3D
        {
            get
            {
                if (m_Coordinate.GetType() == typeof(ASCoord3D<double>))
                {
                    return (ASCoord3D<double>)m_Coordinate;
                }
                return new ASCoord3D<double>(m_Coordinate.Vector3D.X, m_Coordinate.Vector3D.Y, m_Coordinate.Vector3D.Z);
            }
            set { m_Coordinate = value; }
        }

        public ASCoord3D<long> Pos3D_i
        {
            get
            {
                if (m_Coordinate.GetType() == typeof(ASCoord3D<long>))
                {
                    return (ASCoord3D<long>)m_Coordinate;
                }
                return new ASCoord3D<long>((long)m_Coordinate.Vector2D.X, (long)m_Coordinate.Vector2D.Y, (long)m_Coordinate.Vector3D.Z);
            }
            set { m_Coordinate = value; }
        }
        #endregion

        #region Spherical coordinate system UNTESTED

        public ASSphereCoord2D<double> SpherePos2D
        {
            get
            {
                if (m_Coordinate.GetType() == typeof(ASSphereCoord2D<double>))
                {
                    return (ASSphereCoord2D<double>)m_Coordinate;
                }
                // X and Y are carried over as they are, with no conversion between cartesian and
                // spherical values.
                return new ASSphereCoord2D<double>(m_Coordinate.Vector2D.X, m_Coordinate.Vector2D.Y);
            }
            set { m_Coordinate = value; }
        }

        public ASSphereCoord2D<long> SpherePos2D_i
        {
            get
            {
                if (m_Coordinate.GetType() == typeof(ASSphereCoord2D<long>))
                {
                    return (ASSphereCoord2D<long>)m_Coordinate;
                }
                return new ASSphereCoord2D<long>((long)m_Coordinate.Vector2D.X, (long)m_Coordinate.Vector2D.Y);
            }
            set { m_Coordinate = value; }
        }

        public ASSphereCoord3D<double, double> SpherePos3D
        {
            get
            {
                // The type check is exact. Coordinates built by FromWKT are of the non-generic
                // sphere types and never satisfy it, so they are rebuilt here from Vector3D.
                if (m_Coordinate.GetType() == typeof(ASSphereCoord3D<double, double>))
                {
                    return (ASSphereCoord3D<double, double>)m_Coordinate;
                }
                return new ASSphereCoord3D<double, double>(m_Coordinate.Vector3D.X, m_Coordinate.Vector3D.Y, m_Coordinate.Vector3D.Z);
            }
            set { m_Coordinate = value; }
        }

        public ASSphereCoord3D<long, long> SpherePos3D_i
        {
            get
            {
                if (m_Coordinate.GetType() == typeof(ASSphereCoord3D<long, long>))
                {
                    return (ASSphereCoord3D<long, long>)m_Coordinate;
                }
                return new ASSphereCoord3D<long, long>((long)m_Coordinate.Vector2D.X, (long)m_Coordinate.Vector2D.Y, (long)m_Coordinate.Vector3D.Z);
            }
            set { m_Coordinate = value; }
        }

        public ASPoint As2DPoint
        {
            get
            {
                // This always builds a new point, leaving the current point unchanged.
                return new ASPoint(m_Coordinate.As2DCoordinate);
            }
        }
        #endregion

        #endregion

        #region Aggregations

        /// <summary>
        /// Converts the ASPoint into the string representation of its coordinate.
        /// </summary>
        /// <returns>Returns the string</returns>
        public override String ToString()
        {
            return m_Coordinate.ToString();
        }

        #region Basic aggregation operators
        /// <summary>
        /// Equality operator. Returns TRUE (Equal), when the two points are at the same position. NOTE don't use == operator inside this class to compare null coordinates. Only returns true if both ASPoints are 3D points are equal in 3D space and vice versa for 2D points.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="p2"></param>
        /// <returns></returns>
        public static bool operator ==(ASPoint p1, ASPoint p2)
        {
            //Check for null on either side.
            if ((object)p1 == null || (object)p2 == null)
                return (object)p1 == (object)p2;
            else if (p1.Is3DPoint && p2.Is3DPoint)
                return p1.Pos3D == p2.Pos3D;
            // When either side is 2D, only X and Y are compared. A 3D point at (1,2,5) therefore
            // equals a 2D point at (1,2).
            return p1.Pos2D == p2.Pos2D;
        }

        /// <summary>
        /// Inequality operator. Returns TRUE (Unequal), when the two points are NOT the same.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="p2"></param>
        /// <returns></returns>
        public static bool operator !=(ASPoint p1, ASPoint p2)
        {
            return !(p1 == p2);
        }
        #endregion

        #region Addition, subtraction, multiplication and division

        /// <summary>
        /// Operator+ allows to add two ASPoints. Returns the sum p1 + p2, when they are added. If two different dimenisonal coordinates are added, then the first dimenion is returned.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="p2"></param>
        /// <returns></returns>
        public static ASPoint operator +(ASPoint p1, ASPoint p2)
        {
            // Both null checks go through the overloaded ==, which handles null. The other operand
            // is returned as the same instance, and two nulls give null.
            if (p1 == null)
            {
                return p2;
            }
            else if (p2 == null)
            {
                return p1;
            }
            else if (p1.IsSpherical != p2.IsSpherical)
            {
                throw new ASGeometryException();
            }
            else if (p2.Is3DPoint)
            {
                return new ASPoint(p1.m_Coordinate.CalculateOffsetCoordinate(p2.m_Coordinate.Vector3D));
            }
            return new ASPoint(p1.m_Coordinate.CalculateOffsetCoordinate(p2.m_Coordinate.Vector2D));
        }

        /// <summary>
        /// Operator+ allows to translate the point using a 2D vector. Returns the sum p1 + OffEsetVector, when they are added.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="v"></param>
        /// <returns></returns>
        public static ASPoint operator +(ASPoint p1, ASVector2 v)
        {
            if (p1 == null)
            {
                // A null point is treated as the cartesian origin, so the result is a 2D point at
                // the vector itself.
                return new ASPoint(v.X, v.Y);
            }
            return new ASPoint(p1.m_Coordinate.CalculateOffsetCoordinate(v));
        }

        /// <summary>
        /// Operator+ allows to translate the point using a 3D vector.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="v"></param>
        /// <returns></returns>
        public static ASPoint operator +(ASPoint p1, ASVector3 v)
        {
            if (p1 == null)
            {
                return new ASPoint(v.X, v.Y, v.Z);
            }
            return new ASPoint(p1.m_Coordinate.CalculateOffsetCoordinate(v));
        }

        /// <summary>
        /// Operator- allows to subtact two ASPoints. Returns the subtraction p1 - p2, when subtracted. If two different dimenisonal coordinates are subtracted, then the first dimenion is returned.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="p2"></param>
        /// <returns></returns>
        public static ASPoint operator -(ASPoint p1, ASPoint p2)
        {
            // With a null left operand, the right operand is returned as it is.
            if (p1 == null)
            {
                return p2;
            }
            else if (p2 == null)
            {
                return p1;
            }
            else if (p1.IsSpherical != p2.IsSpherical)
            {
                throw new ASGeometryException();
            }
            else if (p2.Is3DPoint)
            {
                return new ASPoint(p1.m_Coordinate.CalculateOffsetCoordinate(-(p2.m_Coordinate.Vector3D)));
            }
            return new ASPoint(p1.m_Coordinate.CalculateOffsetCoordinate(-(p2.m_Coordinate.Vector2D)));
        }

        /// <summary>
        /// Operator- allows to translate the point using a negative 2D vector.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="v"></param>
        /// <returns></returns>
        public static ASPoint operator -(ASPoint p1, ASVector2 v)
        {
            if (p1 == null)
            {
                // A null point is treated as the cartesian origin, so the result is the negated
                // vector as a 2D point.
                return new ASPoint(-v.X, -v.Y);
            }
            return new ASPoint(p1.m_Coordinate.CalculateOffsetCoordinate(-v));
        }

        /// <summary>
        /// Operator- allows to translate the point using a negative 3D vector.
        /// </summary>
        /// <param name="p1"></param>
        /// <param name="v"></param>
        /// <returns></returns>
        public static ASPoint operator -(ASPoint p1, ASVector3 v)
        {
            if (p1 == null)
            {
                return new ASPoint(-v.X, -v.Y, -v.Z);
            }
            return new ASPoint(p1.m_Coordinate.CalculateOffsetCoordinate(-v));
        }

        /// <summary>
        /// Operator"*" in order to scale the point with multiplicator. Returns p * multiplicator, when they are multiplied.
        /// </summary>
        /// <param name="p"></param>
        /// <param name="multiplicator"></param>
        /// <returns></returns>
        public static ASPoint operator *(ASPoint p, double multiplicator)
        {
            // p must not be null; the operator has no null check.
            return new ASPoint(p.m_Coordinate.CalculateMultiplication(multiplicator));
        }

        /// <summary>
        /// Operator"/" in order to scale the point with divisor. Returns p / divisor, when they are divided.
        /// </summary>
        /// <param name="p"></param>
        /// <param name="divisor"></param>
        /// <returns></returns>
        public static ASPoint operator /(ASPoint p, double divisor)
        {
            return new ASPoint(p.m_Coordinate.CalculateDivision(divisor));
        }
        #endregion

        #region Additional comparisons

        /// <summary>
        /// Returns the newly created point in position of point 1 and coordinates of point2 to form a rectangle with lower left as lower coordinates. NOTE this does not work on spherical points.
        /// </summary>
        /// <param name="point1"></param>
        /// <param name="point2"></param>
        /// <returns></returns>
        public static ASPoint GetLowerLeft(ASPoint point1, ASPoint point2)
        {
            // Both points must be non-null. The corner is computed by point1's coordinate type.
            return new ASPoint(point1.m_Coordinate.GetLowerLeft(point2.m_Coordinate));
        }

        /// <summary>
        /// Returns the newly created point in position of point 1 and coordinates of point2 to form a rectangle with upper left (Note only relevant for 3D points with upper meaning higher z value).
        /// </summary>
        /// <param name="point1"></param>
        /// <param name="point2"></param>
        /// <returns></returns>
        public static ASPoint GetUpperLeft(ASPoint point1, ASPoint point2)
        {
            return new ASPoint(point1.m_Coordinate.GetUpperLeft(point2.m_Coordinate));
        }

        /// <summary>
        /// Returns the newly created point in position of point 1 and coordinates of point2 to form a rectangle with upper right (Note only relevant for 3D points with upper meaning higher z value).
        /// </summary>
        /// <param name="point1"></param>
        /// <param name="point2"></param>
        /// <returns></returns>
        public static ASPoint GetUpperRight(ASPoint point1, ASPoint point2)
        {
            return new ASPoint(point1.m_Coordinate.GetUpperRight(point2.m_Coordinate));
        }

        /// <summary>
        /// Returns the newly created point in position of point 1 and coordinates of point2 to form a rectangle with lower right (Note only relevant for 3D points with lower meaning lower z value).
        /// </summary>
        /// <param name="point1"></param>
        /// <param name="point2"></param>
        /// <returns></returns>
        public static ASPoint GetLowerRight(ASPoint point1, ASPoint point2)
        {
            return new ASPoint(point1.m_Coordinate.GetLowerRight(point2.m_Coordinate));
        }
        #endregion

        #region Point methods

        /// <summary>
        /// This methods calculates the Distance between 2 2D or 3D ASPoints. If one is 2D and the other 3D point, then the 2D distance is calculated.
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public double CalculateDistance(ASPoint other)
        {
            // The flag false asks for the full distance. Per the summary, it falls back to 2D only
            // when one point is 2D.
            return m_Coordinate.CalcDistanceTo(other.m_Coordinate, false);
        }

        /// <summary>
        /// This methods calculates the 2D Distance between 2 2D or 3D ASPoints.
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public double Calculate2DDistance(ASPoint other)
        {
            return m_Coordinate.CalcDistanceTo(other.m_Coordinate, true);
        }

        /// <summary>
        /// Calculates the midpoint between this an another aspoint. Throws an exception if one point is spherical and the other is not.
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public ASPoint CalculateMidPoint(ASPoint other)
        {
            // Mixing a cartesian point with a spherical one falls through to the exception at the
            // end.
            if (m_Coordinate.IsCartesian == other.m_Coordinate.IsCartesian)
            {
                if (m_Coordinate.IsCartesian)
                {
                    // If either point is 2D, the result is 2D and any Z is dropped. For example,
                    // (0,0,4) and (2,2) give (1,1).
                    if (m_Coordinate.Is3DCoordinate && other.m_Coordinate.Is3DCoordinate)
                    {
                        ASVector3 midPtOffset = (m_Coordinate.Vector3D + other.m_Coordinate.Vector3D) / 2;
                        return new ASPoint(midPtOffset.X, midPtOffset.Y, midPtOffset.Z);
                    }
                    else
                    {
                        ASVector2 midPtOffset = (m_Coordinate.Vector2D + other.m_Coordinate.Vector2D) / 2;
                        return new ASPoint(midPtOffset.X, midPtOffset.Y);
                    }
                }
                //Assume case spherical
                else if (m_Coordinate.IsSpherical)
                {
                    // Spherical components are averaged arithmetically: (10,20,100) and
                    // (30,40,300) give (20,30,200).
                    if (m_Coordinate.Is3DCoordinate && other.m_Coordinate.Is3DCoordinate)
                    {
                        ASVector3 midPtOffset = (m_Coordinate.Vector3D + other.m_Coordinate.Vector3D) / 2;
                        return new ASPoint(new ASSphereCoord3D<double, double>(midPtOffset.X, midPtOffset.Y, midPtOffset.Z));
                    }
                    else
                    {
                        // A 2D spherical midpoint is returned as a 3D sphere coordinate with a
                        // third component of 0.
                        ASVector2 midPtOffset = (m_Coordinate.Vector2D + other.m_Coordinate.Vector2D) / 2;
                        return new ASPoint(new ASSphereCoord3D<double, double>(midPtOffset.X, midPtOffset.Y, 0));
                    }
                }
            }
            // This is reached when the kinds differ, or when the coordinate is neither cartesian
            // nor spherical.
            throw new ASGeometryException(new ArgumentException(), "", SeverityLevel.ERROR);
        }

        /// <summary>
        /// This methods gets the angle between 3 ASPoints. This ASPoint is the center and refPt1 and refPt2 are the projected points.
        /// </summary>
        /// <param name="refPt1"></param>
        /// <param name="refPt2"></param>
        /// <returns></returns>
        public IAngle CalculateAngle(ASPoint refPt1, ASPoint refPt2)
        {
            if (m_Coordinate == null)
            {
                // With no coordinate held, the result is null rather than an exception.
                return null;
            }
            return m_Coordinate.CalcAngleTo(refPt1.m_Coordinate, refPt2.m_Coordinate);
        }

        /// <summary>
        /// This methods gets the angle between two ASPoints. This point is the center and the refPt is the projected point. This methods is used to compute the position (azimuth and elevation) to reach a referenced point.
        /// </summary>
        /// <param name="refPoint"></param>
        /// <returns></returns>
        public IAngle CalculateAngle(ASPoint refPoint)
        {
            // Only a 3D center passes its own coordinate. A 2D center goes through As2DCoordinate,
            // so the angle is computed in the plane.
            return Is3DPoint ? m_Coordinate.CalcAngleTo(refPoint.m_Coordinate) : m_Coordinate.As2DCoordinate.CalcAngleTo(refPoint.m_Coordinate);
        }
        #endregion

        #region Equality operations

        public override bool Equals(Object other)
        {
            //We assume that the use of this if an other points was indead intended
            if (other is ASPoint)
            {
                ASPoint other2 = (ASPoint)other;
                // This delegates to ==, so Equals follows the same 2D/3D rule as the operator.
                return other2 == this;
            }
            else
            {
                return false;
            }
        }

        public bool Equals(ASPoint other)
        {
            // A null argument gives false through the null handling in ==.
            return other == this;
        }

        public override int GetHashCode()
        {
            return m_Coordinate.Vector2D.GetHashCode();
        }
        #endregion

        #region ToString

        /// <summary>
        /// Frommats and returns the ASPoints for printing purposes in WKT (Well-known text string). Reference: http://en.wikipedia.org/wiki/Well-known_text
        /// </summary>
        /// <returns></returns>
        public string ToWKTString()
        {
            // FromWKT searches its input for the numbers, so it also reads this full "POINT (...)"
            // form back.
            return "POINT (" + m_Coordinate.ToWKTString() + ")";
        }
        #endregion

        #endregion

        #region Private methods

        /// <summary>
        /// This subroutine/factory method provides a default constructed coordinate, which are created upon the default constructor of ASPoint when no specific coordinateSystem is given in the constructors parameters.
        /// </summary>
        /// <returns></returns>
        protected virtual ICoordinate getDefaultCoordinate()
        {
            return s_Origo;
        }

        protected ICoordinate getCoordinate(double x, double y)
        {
            return new ASCoord2D<double>(x, y);
        }

        protected ICoordinate getCoordinate(double x, double y, double z)
        {
            return new ASCoord3D<double>(x, y, z);
        }
        #endregion

        #region Internal variables

        /// <summary>
        /// The coordinate representing the points placement in space, which it is currently represents.
        /// </summary>
        private ICoordinate m_Coordinate;

        /// <summary>
        /// Cached Regex expression for WKT ordinates parsing
        /// </summary>
        private static Regex s_WKTOrdinatesSpecification = new Regex(@"(?<Lon>[+-]?[\d]+([.][\d]+)?)\s+(?<Lat>[+-]?[\d]+([.][\d]+)?)(\s+(?<Elev>[+-]?[\d]*[.]?[\d]))?");


        /// <summary>
        /// The origo of the cartesian coordiante system.
        /// </summary>
        public static readonly ASCoord3D<int> s_Origo = default(ASCoord3D<int>);

        /// <summary>
        /// The origo of the spherical coordiante system.
        /// </summary>
        public static readonly ASSphereCoord3D<long, long> s_SphereOrigo = new ASSphereCoord3D<long, long>(0L, 0L, 0L);
        #endregion
    }
}
