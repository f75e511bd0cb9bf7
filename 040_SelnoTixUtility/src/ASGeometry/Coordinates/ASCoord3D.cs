/*
 * Holds a three-dimensional Cartesian coordinate with X, Y and Z stored as any value type and
 * converted to double through Convert on every read. Mixing with 2D points is decided by the other
 * point: distance and corner methods fall back to X and Y when other is not 3D, while angles
 * always use Vector3D, where a 2D point has Z 0. New points built by offsets, scaling or corners
 * are ASCoord3D<double>, or ASCoord2D<double> when a corner is taken against a 2D point. Latitude
 * and Longitude always throw.
 */
#region Namespaces
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using System;
using System.Globalization;
#endregion

namespace SelnoTix.Utility.ASGeometry.Coordinates
{
    /// <summary>
    /// Class <c>ASCoord3D</c> is a generic type 3D coordinate struct.
    /// </summary>
    [Serializable]
    public struct ASCoord3D<Type> : ICartesianCoordinate where Type : struct
    {
        #region private variables

        private Type m_X;
        private Type m_Y;
        private Type m_Z;

        /// <summary>
        /// Default struct value, so every axis is default(Type), one per closed Type; Origo returns
        /// copies, so this field cannot be altered through it.
        /// </summary>
        private static ASCoord3D<Type> s_Origo = new ASCoord3D<Type>();

        private delegate double NumberSelector(double x1, double x2);

        #endregion private variables


        #region Construction

        /// <summary>
        /// All parameters are optional: new ASCoord3D&lt;int&gt;(1, 2) gives (1 ; 2 ; 0).
        /// </summary>
        public ASCoord3D(Type x = default(Type), Type y = default(Type), Type z = default(Type))
        {
            m_X = x;
            m_Y = y;
            m_Z = z;
        }

        #endregion Construction

        #region properties & non-constructors

        /// <summary>
        /// Propert <c> Is3Dcoordinate </c> shall determine whether it is a 3D coordinate, which ASCoord3D always is.
        /// </summary>
        public bool Is3DCoordinate
        {
            get { return true; }
        }

        public bool IsCartesian
        {
            get { return true; }
        }


        public bool IsSpherical
        {
            get { return false;}
        }

        public static ASCoord3D<Type> Origo
        {
            get
            {
                return s_Origo;
            }
        }

        public ICoordinate OrigoCoordinate
        {
            get
            {
                return s_Origo;
            }
        }

        public ICoordinate As2DCoordinate
        {
            get
            {
                // Drops Z but keeps the stored Type, unlike the corner and offset methods, which
                // convert to double.
                return new ASCoord2D<Type>(m_X, m_Y);
            }
        }

        public long Xi
        {
            get
            {
                return Convert.ToInt64(this.m_X);
            }
        }

        public double X
        {
            get
            {
                return Convert.ToDouble(this.m_X);
            }
        }

        public long Yi
        {
            get
            {
                return Convert.ToInt64(this.m_Y);
            }
        }

        public double Y
        {
            get
            {
                return Convert.ToDouble(this.m_Y);
            }
        }

        /// <summary>
        /// Property <c>'Zi'</c> returns the integer Z portion..
        /// </summary>
        public long Zi
        {
            get
            {
                // For a floating-point Type this rounds to nearest with ties to even and throws
                // OverflowException outside the long range.
                return Convert.ToInt64(this.m_Z);
            }
        }

        /// <summary>
        /// Property <c>'Z'</c> shall return the Z portion of the coordinate.
        /// </summary>
        public double Z
        {
            get
            {
                return Convert.ToDouble(this.m_Z);
            }
        }

        public ASVector2 Vector2D
        {
            get
            {
                return new ASVector2(this.X, this.Y);
            }
        }

        public ASVector3 Vector3D
        {
            get
            {
                return new ASVector3(this.X, this.Y, this.Z);
            }
        }

        public double Latitude
        {
            get
            {
                // Unlike ASCoord2D, these throwing members are public rather than explicit
                // interface implementations, so they can be called directly on the struct.
                throw new NotImplementedException();
            }
        }

        public double Longitude
        {
            get
            {
                throw new NotImplementedException();
            }
        }

        #endregion

        #region Methods

        public override string ToString()
        {
            // Uses the current culture's number format; ToWKTString is the culture-fixed form.
            return $"({m_X} ; {m_Y} ; {m_Z})";
        }
        #endregion Methods

        #region operators

        public static bool operator ==(ASCoord3D<Type> c1, ASCoord3D<Type> c2)
        {
            // Differences below double.Epsilon can only be zero, so this is exact equality on all
            // three axes, and NaN never compares equal.
            return Math.Abs(c1.X - c2.X) < double.Epsilon &&
                Math.Abs(c1.Y - c2.Y) < double.Epsilon &&
                Math.Abs(c1.Z - c2.Z) < double.Epsilon;
        }

        public static bool operator !=(ASCoord3D<Type> c1, ASCoord3D<Type> c2)
        {
            return !(c1 == c2);
        }

        #endregion operators

        /// <summary>
        /// The setters mutate in place, so they have no lasting effect when called on a copy such
        /// as the value returned by Origo.
        /// </summary>
        public void SetX(Type x)
        {
            m_X = x;
        }

        public void SetY(Type y)
        {
            m_Y = y;
        }

        public void SetZ(Type z)
        {
            m_Z = z;
        }

        #region IEquatable<ASCoord3D<Type>> Members

        public override bool Equals(object other)
        {
            // Only a boxed ASCoord3D of the same Type can match; an ASCoord2D or another Type
            // argument returns false.
            if (other is ASCoord3D<Type>)
            {
                ASCoord3D<Type> otherCoord = (ASCoord3D<Type>)other;
                return otherCoord == this;
            }
            else return false;

        }

        public bool Equals(ASCoord3D<Type> other)
        {
            // Uses double.Equals, which, unlike ==, counts NaN as equal to NaN.
            return this.X.Equals(other.X) &&
                   this.Y.Equals(other.Y) &&
                   this.Z.Equals(other.Z);
        }

        public override int GetHashCode()
        {
            // Hashing is delegated to the ASVector3 built from the double X, Y and Z.
            return this.Vector3D.GetHashCode();
        }

        #endregion IEquatable<ASCoord3D<Type>> Members


        #region ICoordinate Members

        /// <summary>
        /// Method <c>CalcDistanceTo</c> shall calculate the straight line distance between this and
        /// other
        /// </summary>
        /// <param name="other">Coordinate to be compared with</param>
        /// <param name="b2DDistance">Optional: Calculate 2D distance</param>
        /// <returns></returns>
        public double CalcDistanceTo(ICoordinate other, bool b2DDistance = false)
        {
            if (!other.IsCartesian)
            {
                throw new ASGeometryException(new NotImplementedException(), String.Empty);
            }
            else
            {
                //If Is3DCoordinate of other is false return the difference between the 2D vectors.
                if (b2DDistance || !other.Is3DCoordinate)
                {
                    // With a 2D other, this point's Z is left out entirely, so (0,0,5) and 2D
                    // (0,0) are at distance 0 rather than 5.
                    return (this.Vector2D - other.Vector2D).Length;
                }
                else
                {
                    return (this.Vector3D - other.Vector3D).Length;
                }
            }
        }

        /// <summary>
        /// In every corner method Z follows the Y selector: the two Lower methods take the smaller
        /// Z and the two Upper methods the larger.
        /// </summary>
        public ICoordinate GetLowerLeft(ICoordinate other)
        {
            NumberSelector xsel = Math.Min;
            NumberSelector ysel = Math.Min;
            NumberSelector zsel = Math.Min;

            if (!other.IsCartesian) { throw new ASGeometryException(); }

            return getCoord(other, xsel, ysel, zsel);
        }

        public ICoordinate GetUpperRight(ICoordinate other)
        {
            NumberSelector xsel = Math.Max;
            NumberSelector ysel = Math.Max;
            NumberSelector zsel = Math.Max;


            if (!other.IsCartesian) { throw new ASGeometryException(); }

            return getCoord(other, xsel, ysel, zsel);
        }

        /// <summary>
        /// Minimum X with maximum Y and Z; this (5,1,0) and 3D other (2,4,7) give (2,4,7).
        /// </summary>
        public ICoordinate GetUpperLeft(ICoordinate other)
        {
            NumberSelector xsel = Math.Min;
            NumberSelector ysel = Math.Max;
            NumberSelector zsel = Math.Max;


            if (!other.IsCartesian) { throw new ASGeometryException(); }

            return getCoord(other, xsel, ysel, zsel);
        }

        /// <summary>
        /// Maximum X with minimum Y and Z; this (5,1,0) and 3D other (2,4,7) give (5,1,0).
        /// </summary>
        public ICoordinate GetLowerRight(ICoordinate other)
        {
            NumberSelector xsel = Math.Max;
            NumberSelector ysel = Math.Min;
            NumberSelector zsel = Math.Min;

            if (!other.IsCartesian) { throw new ASGeometryException(); }

            return getCoord(other, xsel, ysel, zsel);
        }


        public ICoordinate CalculateOffsetCoordinate(ASVector2 v)
        {
            // A 2D offset moves X and Y only and carries Z over unchanged.
            return new ASCoord3D<double>(this.X + v.X, this.Y + v.Y, this.Z);
        }

        public ICoordinate CalculateOffsetCoordinate(ASVector3 v)
        {
            return new ASCoord3D<double>(this.X + v.X, this.Y + v.Y, this.Z + v.Z);
        }

        public ICoordinate CalculateMultiplication(double multiplicator)
        {
            return new ASCoord3D<double>(this.X * multiplicator, this.Y * multiplicator, this.Z * multiplicator);
        }

        public ICoordinate CalculateDivision(double divisor)
        {
            // Double division, so a divisor of 0 produces infinities or NaN, not an exception.
            return new ASCoord3D<double>(this.X / divisor, this.Y / divisor, this.Z / divisor);
        }

        private ICoordinate getCoord(ICoordinate other,
            NumberSelector xDelegate,
            NumberSelector yDelegate,
            NumberSelector zDelegate)
        {
            // The output dimension follows other: against 2D (2,4), this (5,1,9) in GetLowerLeft
            // gives the 2D point (2,1) and its Z is discarded.
            if (other.Is3DCoordinate)
            {
                return new ASCoord3D<Double>(xDelegate(Convert.ToDouble(this.m_X), other.Vector3D.X),
                                     yDelegate(Convert.ToDouble(this.m_Y), other.Vector3D.Y),
                                     zDelegate(Convert.ToDouble(this.m_Z), other.Vector3D.Z));
            }
            else
            {
                return new ASCoord2D<double>(xDelegate(Convert.ToDouble(this.m_X), other.Vector2D.X),
                                         yDelegate(Convert.ToDouble(this.m_Y), other.Vector2D.Y));
            }
        }

        #endregion ICoordinate Members

        /// <summary>
        /// Method <c>CalcAngleTo</c> shall calculate the angle between this and other coordinate
        /// </summary>
        /// <param name="other">Other coordinate</param>
        /// <returns>Returns the angle calculated</returns>
        public IAngle CalcAngleTo(ICoordinate other)
        {
            if (other.IsCartesian)
            {
                return Origo.CalcAngleTo(this, other);
            }
            else return Origo.CalcAngleTo(this, other);

        }

        /// <summary>
        /// Method <c>CalcAngleTo</c> shall return the angle between two reference points in the Cartesian room
        /// </summary>
        /// <param name="refPt1">coordinat for first reference point</param>
        /// <param name="refPt2">Coordinat for second reference point</param>
        /// <returns>Returns the angle calculated</returns>
        public IAngle CalcAngleTo(ICoordinate refPt1, ICoordinate refPt2)
        {
            // Null reference points or a mix of Cartesian and non-Cartesian points return null
            // rather than throwing.
            if (refPt1 != null && refPt2 != null &&
                this.IsCartesian == refPt1.IsCartesian && this.IsCartesian == refPt2.IsCartesian)
            {
                // Vector3D is used even for 2D reference points, which then count as lying at Z 0.
                ASVector3 v1 = refPt1.Vector3D - this.Vector3D;
                ASVector3 v2 = refPt2.Vector3D - this.Vector3D;

                double v1Magnitude = v1.Length;
                double v2Magnitude = v2.Length;

                // A reference point equal to this makes a zero-length vector, which would divide
                // by zero, so it is rejected with ArithmeticException.
                if (v1Magnitude < Double.Epsilon || v2Magnitude < Double.Epsilon)
                {
                    throw new System.ArithmeticException();
                }

                double cosRad = v1.CalculateDotProduct(v2) /
                                       (v1Magnitude * v2Magnitude);
                // Clamping keeps Math.Acos from returning NaN when rounding pushes the cosine just
                // past ±1; with this at the origin, refPt1 (1,0,0) and refPt2 (2,0,0) give cosine
                // 1 and an angle of 0 radians.
                double angleRad = Math.Acos(Math.Max(-1.0, Math.Min(1.0, cosRad)));

                return new ASAngle(angleRad, AngleSystemType.Radian);
            }
            return null;
        }

        public string ToWKTString()
        {
       
            // The format indices put m_Y first, then m_X, then m_Z, with en-US '.' decimals: (1.5,
            // 2, 3) gives "2 1.5 3".
            return string.Format(new CultureInfo( "en-US" ), "{1} {0} {2}", m_X, m_Y, m_Z);
        }

    }
}
