/*
 * Holds a two-dimensional Cartesian coordinate whose X and Y are stored as any value type and
 * converted through Convert on every read, so all arithmetic, comparison and corner-finding is
 * done in double. Distances and angles subtract the ASVector2 or ASVector3 of two coordinates;
 * Vector3D pads Z with zero so a 2D point can meet a 3D one. Every operation that builds a new
 * point (offsets, scaling, corners) returns an ASCoord2D<double>, whatever the stored Type. Z, Zi,
 * Latitude and Longitude throw, so callers test Is3DCoordinate and IsCartesian before reading
 * them.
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
    /// Class <c>ASCoord2D</c> is a generic type 2D coordinate struct.
    /// </summary>
    [Serializable]
    public struct ASCoord2D<Type> : ICartesianCoordinate where Type : struct
    {
        #region private variables

        private Type m_X;
        private Type m_Y;

        /// <summary>
        /// Default struct value, so both fields are default(Type), e.g. 0 for numeric types; there
        /// is one per closed Type, and Origo hands out copies, so mutating a returned origin never
        /// changes this field.
        /// </summary>
        private static ASCoord2D<Type> s_Origo = new ASCoord2D<Type>();

        /// <summary>
        /// Lets each corner method pick Math.Min or Math.Max per axis and hand the choice to
        /// getCoord.
        /// </summary>
        private delegate double NumberSelector(double x1, double x2);

        #endregion private variables


        #region Construction

        /// <summary>
        /// Both parameters are optional, so new ASCoord2D&lt;int&gt;(3) gives (3 ; 0).
        /// </summary>
        public ASCoord2D(Type x = default(Type), Type y = default(Type))
        {
            m_X = x;
            m_Y = y;
        }

        #endregion Construction

        #region properties & non-constructors

        /// <summary>
        /// Protperty <c>Is3DCoordinate</c> shall always return false as a 2D coordinate shall not be used to 
        /// hold information of a given coordinate that contains a reference to a 3rd dimension
        /// </summary>
        public bool Is3DCoordinate
        {
            get { return false; }
        }

        public bool IsCartesian
        {
            get { return true; }
        }

        public bool IsSpherical
        {
            get { return false;}

        }

        public static ASCoord2D<Type> Origo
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
                // Boxing copies the struct, so a later SetX or SetY on this value does not reach
                // the returned ICoordinate.
                return this;
            }
        }

        /// <summary>
        /// property 'X' holds the cartesian, left / right, x coordinate.
        /// </summary>
        public long Xi
        {
            get
            {
                // For a floating-point Type, Convert.ToInt64 rounds to the nearest integer with
                // ties to even (2.5 gives 2, 3.5 gives 4) and throws OverflowException outside the
                // long range.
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

        /// <summary>
        /// property 'Y' holds the cartesian, up / down,  y coordinate.
        /// </summary>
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
        /// Property <c>Zi</c> shall return the integer Z portion of the coordinate, which being 
        /// ASCoord2D shall throw an ASGeometryDimensionException
        /// </summary>
        public long Zi
        {
            get
            {
                // Throwing instead of returning 0 forces callers to use Is3DCoordinate; Vector3D
                // is the path that supplies a zero Z.
                throw new ASGeometryDimensionException();
            }
        }

        /// <summary>
        /// Property <c>Z</c> shall return the Z portion of the coordinate, which being 
        /// ASCoord2D shall throw an ASGeometryDimensionException
        /// </summary>
        public double Z
        {
            get
            {
                throw new ASGeometryDimensionException();
            }
        }

        public ASVector2 Vector2D
        {
            get
            {
                return new ASVector2(X, Y);
            }
        }

        public ASVector3 Vector3D
        {
            get
            {
                // The zero Z lets CalcDistanceTo and angle code subtract this point from a 3D
                // point in ASVector3 form.
                return new ASVector3(X, Y, (double)0);
            }
        }

        double ICoordinate.Latitude
        {
            get
            {
                // Explicit interface member, reachable only through ICoordinate, and it always
                // throws.
                throw new NotImplementedException();
            }
        }

        double ICoordinate.Longitude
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
            // Formats with the current culture, so 1.5 may print as "1,5" on some systems;
            // ToWKTString is the culture-fixed form.
            return $"({m_X} ; {m_Y})";
        }

        /// <summary>
        /// Mutates in place; called on a copy (for example the value returned by Origo or a list
        /// indexer) the change is lost.
        /// </summary>
        public void SetX(Type x )
        {
            m_X = x;
        }

        public void SetY(Type y)
        {
            m_Y = y;
        }
        #endregion Methods

        #region operators

        public static bool operator ==(ASCoord2D<Type> c1, ASCoord2D<Type> c2)
        {
            // double.Epsilon is the smallest positive double, so a difference below it can only be
            // zero: this is an exact comparison of the converted values, and NaN never compares
            // equal.
            return Math.Abs(c1.X - c2.X) < double.Epsilon &&
                Math.Abs(c1.Y - c2.Y) < double.Epsilon;
        }

        public static bool operator !=(ASCoord2D<Type> c1, ASCoord2D<Type> c2)
        {
            return !(c1 == c2);
        }

        #endregion operators


        #region IEquatable<ASCoord2D<Type>> Members

        public override bool Equals(object other)
        {
            // Only a boxed ASCoord2D with the same Type matches, so ASCoord2D<int>(1,2) never
            // equals a boxed ASCoord2D<double>(1,2).
            if (other is ASCoord2D<Type>)
            {
                ASCoord2D<Type> otherCoord = (ASCoord2D<Type>)other;
                return otherCoord == this;
            }
            else return false;

        }

        public bool Equals(ASCoord2D<Type> other)
        {
            // double.Equals, unlike the == operator above, treats NaN as equal to NaN.
            return this.X.Equals(other.X) &&
                   this.Y.Equals(other.Y);
        }

        public override int GetHashCode()
        {
            // Hashing is delegated to the ASVector2 built from the double X and Y.
            return this.Vector2D.GetHashCode();
        }

        #endregion IEquatable<ASCoord2D<Type>> Members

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
            // A null other raises NullReferenceException here; a non-Cartesian one raises
            // ASGeometryException wrapping NotImplementedException.
            if (!other.IsCartesian)
            {
                throw new ASGeometryException(new NotImplementedException(), String.Empty);
            }
            else
            {
                // Falls back to the planar difference when asked to or when other is 2D; only a 3D
                // other with b2DDistance false uses Vector3D, where this point's Z is 0.
                if (b2DDistance || !other.Is3DCoordinate)
                {
                    return (this.Vector2D - other.Vector2D).Length;
                }
                else
                {
                    return (this.Vector3D - other.Vector3D).Length;
                }
            }
        }


        /// <summary>
        /// Per-axis minimum; this (5,1) and other (2,4) give (2,1). Only other's X and Y are read,
        /// so a 3D other's Z is dropped.
        /// </summary>
        public ICoordinate GetLowerLeft(ICoordinate other)
        {
            NumberSelector xsel = Math.Min;
            NumberSelector ysel = Math.Min;

            if (!other.IsCartesian) { throw new ASGeometryException(); }

            return getCoord(other, xsel, ysel);            
        }

        public ICoordinate GetUpperRight(ICoordinate other)
        {
            NumberSelector xsel = Math.Max;
            NumberSelector ysel = Math.Max;


            if (!other.IsCartesian) { throw new ASGeometryException(); }

            return getCoord(other, xsel, ysel);
        }

        /// <summary>
        /// Minimum X with maximum Y; this (5,1) and other (2,4) give (2,4).
        /// </summary>
        public ICoordinate GetUpperLeft(ICoordinate other)
        {
            NumberSelector xsel = Math.Min;
            NumberSelector ysel = Math.Max;

            if (!other.IsCartesian) { throw new ASGeometryException(); }

            return getCoord(other, xsel, ysel);
        }

        /// <summary>
        /// Maximum X with minimum Y; this (5,1) and other (2,4) give (5,1).
        /// </summary>
        public ICoordinate GetLowerRight(ICoordinate other)
        {
            NumberSelector xsel = Math.Max;
            NumberSelector ysel = Math.Min;

            if (!other.IsCartesian) { throw new ASGeometryException(); }

            return getCoord(other, xsel, ysel);
        }

        #endregion ICoordinate Members


        /// <summary>
        /// Measures the angle at the origin between the rays to this point and to other, through
        /// the three-point overload.
        /// </summary>
        public IAngle CalcAngleTo(ICoordinate other)
        {
            
            if (other.IsCartesian)
            {
                return Origo.CalcAngleTo(this, other);
            }
            else return Origo.CalcAngleTo(this, other);

        }

        public IAngle CalcAngleTo(ICoordinate refPt1, ICoordinate refPt2)
        {
            // Null reference points or a mix of Cartesian and non-Cartesian points yield null
            // rather than an exception.
            if (refPt1 == null || refPt2 == null)
            {
                return null;
            }

            if (!(this.IsCartesian == refPt1.IsCartesian && this.IsCartesian == refPt2.IsCartesian))
            {
                return null;
            }

            ASVector2 v1 = refPt1.Vector2D - this.Vector2D;
            ASVector2 v2 = refPt2.Vector2D - this.Vector2D;

            double v1Magnitude = v1.Length;
            double v2Magnitude = v2.Length;


            // A reference point equal to this gives a zero-length vector and would divide by zero
            // below, so it is rejected with ArithmeticException.
            if (v1Magnitude < Double.Epsilon || v2Magnitude < Double.Epsilon)
            {
                throw new System.ArithmeticException();
            }

            // Cosine of the angle is dot product over the product of lengths; this (0,0), refPt1
            // (1,0), refPt2 (0,2) give 0/(1·2)=0, and Math.Acos(0) is π/2. Math.Acos returns
            // values from 0 to π.
            double cosRad = v1.CalculateDotProduct(v2) /
                                   (v1Magnitude * v2Magnitude);
            double angleRad = Math.Acos(cosRad);

            return new ASAngle(angleRad, AngleSystemType.Radian);
        }

        public ICoordinate CalculateOffsetCoordinate(ASVector2 v)
        {
            return new ASCoord2D<double>(this.X + v.X, this.Y + v.Y);
        }

        public ICoordinate CalculateOffsetCoordinate(ASVector3 v)
        {
            // The vector's Z is ignored, so the result stays 2D.
            return new ASCoord2D<double>(this.X + v.X, this.Y + v.Y);
        }

        public ICoordinate CalculateMultiplication(double multiplicator)
        {
            return new ASCoord2D<double>(this.X * multiplicator, this.Y * multiplicator);
        }

        public ICoordinate CalculateDivision(double divisor)
        {
            // Double division, so a divisor of 0 yields infinities or NaN rather than an
            // exception.
            return new ASCoord2D<double>(this.X / divisor, this.Y / divisor);
        }

        private ICoordinate getCoord(ICoordinate other,
            NumberSelector xDelegate,
            NumberSelector yDelegate)
        {
            // Both selectors see doubles: this point's raw fields converted and other's X and Y
            // read through Vector2D.
            return new ASCoord2D<double>(xDelegate(Convert.ToDouble(this.m_X), other.Vector2D.X),
                    yDelegate(Convert.ToDouble(this.m_Y), other.Vector2D.Y));
        }


        public string ToWKTString()
        {
            // en-US fixes '.' as the decimal separator, so (1.5, 2) always gives "1.5 2":
            // space-separated X then Y, with no parentheses.
            return string.Format(new CultureInfo( "en-US" ), "{0} {1}", m_X, m_Y);
        }
    }
}
