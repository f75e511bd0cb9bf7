/*
 * Defines a serializable two-component double vector used by the geometry code for arithmetic,
 * rotation, normalization, interpolation, distances, angles, ordering and formatting. Most methods
 * build new values from the X and Y fields; the instance mutators Normalize, the Length setter and
 * the setters of X, Y, Array and the indexer change the struct in place. Equality compares
 * components within double.Epsilon, while the ordering operators, CompareTo, Max and Min compare
 * squared lengths. Instance overloads forward to the static versions with this as the first
 * operand.
 */
using SelnoTix.Utility.ASGeometry.Primitives.Angles;
using SelnoTix.Utility.ASGeometry.Ressources;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Xml.Serialization;

namespace SelnoTix.Utility.ASGeometry.Primitives
{
    [Serializable]
    public struct ASVector2 : IComparable, IComparable<ASVector2>, IEquatable<ASVector2>, IFormattable
    {
        #region Declarations

        private double m_X;
        private double m_Y;

        #endregion Declarations

        #region Constructors

        /// <summary>
        /// Both parameters default to zero, so new ASVector2() and ASVector2() with no arguments
        /// give the origin.
        /// </summary>
        public ASVector2(double x = 0.0, double y = 0.0)
        {
            m_X = x;
            m_Y = y;
        }

        public ASVector2(double[] xy)
        {
            // Both fields must be assigned before the Array property can be used inside a struct
            // constructor; the setter then overwrites them or throws if the array does not hold
            // exactly two values.
            m_X = 0.0;
            m_Y = 0.0;

            Array = xy;
        }

        public ASVector2(ASVector2 vector)
        {
            m_X = vector.m_X;
            m_Y = vector.m_Y;
        }

        public ASVector2(ASPoint p1, ASPoint p2)
        {
            // Only p1 decides between spherical and planar 2D positions, and the result points
            // from p1 to p2.
            if (p1.Coordinate.IsSpherical)
            {
                this = p2.SpherePos2D.Vector2D - p1.SpherePos2D.Vector2D;
            }
            else
            {
                this = p2.Pos2D.Vector2D - p1.Pos2D.Vector2D;
            }
        }

        #endregion Constructors

        #region Properties

        public double X { get => m_X; set => m_X = value; }
        public double Y { get => m_Y; set => m_Y = value; }

        /// <summary>
        /// X and Y already carry the state for XML serialization, so this read/write mirror is
        /// skipped to avoid writing the components twice.
        /// </summary>
        [XmlIgnore]
        public double[] Array
        {
            // Each read allocates a fresh array, so writing into the returned array does not
            // change the vector.
            get => new double[] { X, Y };
            set
            {
                // A null array fails when its Length is read, before this check.
                if (value.Length == 2)
                {
                    m_X = value[0];
                    m_Y = value[1];
                }
                else
                {
                    throw new ASGeometryException(new ArgumentException(ASGeometryRessources.ERR_TWO_COMPONENTS), "", SeverityLevel.Error);
                }
            }
        }

        public double this[int index]
        {
            // Index 0 maps to X and 1 to Y; any other index throws a plain ArgumentException
            // rather than an ASGeometryException.
            get => index switch
            {
                0 => X,
                1 => Y,
                _ => throw new ArgumentException(ASGeometryRessources.ERR_TWO_COMPONENTS, ASGeometryRessources.MSG_INDEX),
            };
            set
            {
                switch (index)
                {
                    case 0: X = value; break;
                    case 1: Y = value; break;
                    default: throw new ArgumentException(ASGeometryRessources.ERR_TWO_COMPONENTS, ASGeometryRessources.MSG_INDEX);
                }
            }
        }

        public double Length
        {
            get => Math.Sqrt(sumComponentsSqrs());
            // Setting a length rescales both components by value / Length and keeps the direction:
            // (3, 4) has length 5, and setting 10 multiplies by 2 to give (6, 8). Setting 0 on a
            // nonzero vector yields the origin.
            set
            {
                if (value < 0.0)
                {
                    throw new ASGeometryException(new ArgumentOutOfRangeException(ASGeometryRessources.MSG_VALUE, value, ASGeometryRessources.MSG_MAGNITUDE), "", SeverityLevel.Error);
                }
                else if (this == ASVector2.s_Origin)
                {
                    throw new ArgumentException(ASGeometryRessources.MSG_MAGNITUDE, ASGeometryRessources.MSG_THIS);
                }
                else { this *= value / Length; }
            }
        }

        #endregion Properties

        #region Functions

        /// <summary>
        /// Applies the standard rotation matrix, turning the vector counterclockwise for a positive
        /// angle: (1, 0) rotated by a right angle gives about (0, 1), with rounding leaving a tiny
        /// X.
        /// </summary>
        public ASVector2 Rotate(ASAngle angle)
        {
            double cosAngle = Math.Cos(angle.Radian);
            double sinAngle = Math.Sin(angle.Radian);
            return new ASVector2((X * cosAngle) - (Y * sinAngle),
                                    (X * sinAngle) + (Y * cosAngle));
        }

        #endregion Functions

        #region Operators

        public static ASVector2 operator +(ASVector2 op1, ASVector2 op2) => new ASVector2(op1.m_X + op2.m_X, op1.m_Y + op2.m_Y);
        public static ASVector2 operator -(ASVector2 op1, ASVector2 op2) => new ASVector2(op1.m_X - op2.m_X, op1.m_Y - op2.m_Y);
        public static ASVector2 operator *(ASVector2 v1, Double s2) => new ASVector2(v1.X * s2, v1.Y * s2);
        public static ASVector2 operator *(Double s2, ASVector2 v1) => new ASVector2(v1.X * s2, v1.Y * s2);
        public static ASVector2 operator /(ASVector2 op1, Double divisor)
        {
            // double.Epsilon is the smallest positive double, so only a divisor of zero or that
            // subnormal value throws; other tiny divisors can still produce infinities.
            if (Math.Abs(divisor) <= double.Epsilon)
            {
                throw new DivideByZeroException();
            }
            else { return new ASVector2(op1.m_X / divisor, op1.m_Y / divisor); }
        }

        public static ASVector2 operator -(ASVector2 op1) => new ASVector2(-op1.m_X, -op1.m_Y);

        /// <summary>
        /// These comparisons use squared lengths, which keep the same order as lengths without a
        /// square root; direction is ignored.
        /// </summary>
        public static bool operator <(ASVector2 v1, ASVector2 v2) => v1.sumComponentsSqrs() < v2.sumComponentsSqrs();
        public static bool operator >(ASVector2 v1, ASVector2 v2) => v1.sumComponentsSqrs() > v2.sumComponentsSqrs();
        public static bool operator <=(ASVector2 v1, ASVector2 v2) => v1.sumComponentsSqrs() <= v2.sumComponentsSqrs();
        public static bool operator >=(ASVector2 v1, ASVector2 v2) => v1.sumComponentsSqrs() >= v2.sumComponentsSqrs();

        /// <summary>
        /// The tolerance is double.Epsilon, so in practice this is an exact comparison of both
        /// components.
        /// </summary>
        public static bool operator ==(ASVector2 v1, ASVector2 v2) => (Math.Abs(v1.X - v2.X) <= double.Epsilon) && (Math.Abs(v1.Y - v2.Y) <= double.Epsilon);
        public static bool operator !=(ASVector2 v1, ASVector2 v2) => !(v1 == v2);

        #endregion Operators

        public static readonly ASVector2 s_Origin = new ASVector2(0.0, 0.0);
        public static readonly ASVector2 s_XAxis = new ASVector2(1.0, 0.0);
        public static readonly ASVector2 s_YAxis = new ASVector2(0.0, 1.0);

        /// <summary>
        /// Shared by Length and the ordering operators.
        /// </summary>
        private double sumComponentsSqrs() => (m_X * m_X) + (m_Y * m_Y);

        public double CalculateDotProduct(ASVector2 other) => (m_X * other.m_X) + (m_Y * other.m_Y);

        public static ASVector2 Normalize(ASVector2 v1)
        {
            // A zero-length vector has no direction, so it is rejected instead of producing NaN
            // components.
            if (v1.Length <= double.Epsilon)
            {
                throw new ASGeometryException(new DivideByZeroException(ASGeometryRessources.ERR_NORMALIZE_0), "", SeverityLevel.Error);
            }
            else
            {
                Double factor = 1.0 / v1.Length;
                return new ASVector2(v1.X * factor, v1.Y * factor);
            }
        }

        /// <summary>
        /// Replaces this struct with its unit vector in place and throws like the static overload
        /// on a zero vector.
        /// </summary>
        public void Normalize() => this = Normalize(this);

        public static ASVector2 Interpolate(ASVector2 v1, ASVector2 v2, double control, bool bAllowExtrapolation)
        {
            // Without extrapolation the control value must lie in [0, 1]; with it, values outside
            // extend the line past v1 or v2.
            if (!bAllowExtrapolation && ((control > 1) || (control < 0)))
            {
                throw new ASGeometryException(new ArgumentOutOfRangeException(
                    ASGeometryRessources.MSG_CONTROL, control,
                    ASGeometryRessources.ERR_INTERPOLATION_RANGE + "\n" +
                    ASGeometryRessources.ERR_ARGUMENT_VALUE + control.ToString()), "", SeverityLevel.Error);
            }
            else { return new ASVector2((v1.X * (1 - control)) + (v2.X * control), (v1.Y * (1 - control)) + (v2.Y * control)); }
        }

        public static ASVector2 Interpolate(ASVector2 v1, ASVector2 v2, double control) => Interpolate(v1, v2, control, false);
        public ASVector2 Interpolate(ASVector2 other, double control, bool bAllowExtrapolation = false) => Interpolate(this, other, control, bAllowExtrapolation);

        /// <summary>
        /// Calculates distance between two vectors.
        /// </summary>
        /// <param name="v1">The first vector.</param>
        /// <param name="v2">The second vector.</param>
        public static Double Distance(ASVector2 v1, ASVector2 v2) => Math.Sqrt(((v1.X - v2.X) * (v1.X - v2.X)) + ((v1.Y - v2.Y) * (v1.Y - v2.Y)));
        public Double Distance(ASVector2 other) => Distance(this, other);

        /// <summary>
        /// Calculates angle between two vectors.
        /// </summary>
        /// <param name="v1">The first vector.</param>
        /// <param name="v2">The second vector.</param>
        public static Double CalculateAngle(ASVector2 v1, ASVector2 v2) => Math.Acos(Math.Max(-1.0, Math.Min(1.0, ASVector2.Normalize(v1).CalculateDotProduct(ASVector2.Normalize(v2)))));
        public Double CalculateAngle(ASVector2 other) => CalculateAngle(this, other);

        /// <summary>
        /// Returns the highest vector according to component sum of squares.
        /// </summary>
        public static ASVector2 Max(ASVector2 v1, ASVector2 v2) => v1 >= v2 ? v1 : v2;
        public ASVector2 Max(ASVector2 other) => Max(this, other);

        /// <summary>
        /// Returns the lowest vector according to component sum of squares.
        /// </summary>
        public static ASVector2 Min(ASVector2 v1, ASVector2 v2) => v1 <= v2 ? v1 : v2;
        public ASVector2 Min(ASVector2 other) => Min(this, other);

        #region Output

        public override string ToString() => ToString(null, null);

        public string ToVerbString()
        {
            // Concatenating onto a null string treats it as empty, so the first label starts the
            // text.
            string s = null;
            if (IsUnitVector())
            {
                s += ASGeometryRessources.MSG_UNIT_VECTOR;
            }
            else
            {
                s += ASGeometryRessources.MSG_POSITIONAL_VECTOR;
            }
            s += string.Format("( x={0}, y={1} )", X, Y);
            s += ASGeometryRessources.MSG_MAGNITUDE + Length.ToString();
            return s;
        }

        public string ToString(string format, IFormatProvider formatProvider)
        {
            // With no format the components use default formatting, and formatProvider is ignored.
            if ((format == null) || (format == string.Empty))
            {
                return string.Format("({0}, {1})", X, Y);
            }
            else
            {
                // A leading lowercase 'x' or 'y' selects one component and passes the rest as its
                // format: "xF2" on (1.234, 5) returns "1.23". Any other format, such as "F2", is
                // applied to both, giving "(1.23, 5.00)".
                char firstChar = format[0];
                string newFormatString = null;
                if (format.Length > 1)
                {
                    newFormatString = format.Substring(1);
                }
                switch (firstChar)
                {
                    case 'x': return X.ToString(newFormatString, formatProvider);
                    case 'y': return Y.ToString(newFormatString, formatProvider);
                }
                return string.Format("({0}, {1})", X.ToString(format, formatProvider), Y.ToString(format, formatProvider));
            }
        }

        #endregion Output

        #region IComparable and equality members

        /// <summary>
        /// Built from the component sum, so (1, 2) and (2, 1) share a hash code.
        /// </summary>
        public override int GetHashCode() => (int)((X + Y) % int.MaxValue);

        public override bool Equals(object other)
        {
            if (other is ASVector2)
            {
                ASVector2 otherVector = (ASVector2)other;
                return otherVector == this;
            }
            return false;
        }

        public bool Equals(ASVector2 other) => other == this;

        /// <summary>
        /// Two vectors of equal length but different direction compare as 0 here, even though ==
        /// reports them unequal.
        /// </summary>
        public int CompareTo(ASVector2 other)
        {
            if (this < other)
            {
                return -1;
            }
            else if (this > other)
            {
                return 1;
            }
            else { return 0; }
        }

        public int CompareTo(object other)
        {
            if (other is ASVector2)
            {
                return CompareTo((ASVector2)other);
            }
            else
            {
                // A null argument reaches the type lookup in this message and throws there
                // instead.
                throw new ASGeometryException(new ArgumentException(ASGeometryRessources.ERR_NON_VECTOR_COMPARISON + "\n" +
                    ASGeometryRessources.ERR_ARGUMENT_TYPE + other.GetType().ToString(), ASGeometryRessources.MSG_CONTROL), "", SeverityLevel.Error);
            }
        }

        #endregion IComparable and equality members

        #region Checks

        /// <summary>
        /// Returns true if vector is a unit vector.
        /// </summary>
        public static Boolean IsUnitVector(ASVector2 v1) => Math.Abs(v1.Length - 1) <= 1.0 / (1L << 52);
        public Boolean IsUnitVector() => IsUnitVector(this);

        /// <summary>
        /// Returns true if the vectors are perpendicular.
        /// </summary>
        public static Boolean IsPerpendicular(ASVector2 v1, ASVector2 v2) => Math.Abs(v1.CalculateDotProduct(v2)) <= double.Epsilon;
        public Boolean IsPerpendicular(ASVector2 other) => IsPerpendicular(this, other);

        #endregion Checks
    }
}
