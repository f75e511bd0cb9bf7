using System;

namespace SelnoTix.Utility.ASGeometry.Primitives.Angles
{
    /// <summary>
    /// Angle is a double value, that is represented in radian or grad
    /// and has a magnitude [0 - 2*PI] [0 - 360]
    /// </summary>
    [Serializable()]
    public struct ASAngle :
        IAngle, IEquatable<IAngle> // Basic angle value double, radian or grad ans various methods
    {
        /// <summary>
        /// These use the Degree constructor argument, so they keep their value in degrees, while
        /// the fields below keep theirs in radians.
        /// </summary>
        public static readonly ASAngle Angle000 = new ASAngle(0,
            AngleSystemType
                .Degree); // static read only ASAngle 000 which is a initializer
        public static readonly ASAngle Angle090 = new ASAngle(90,
            AngleSystemType
                .Degree); // static read only ASAngle 090 which is a initializer
        public static readonly ASAngle Angle180 = new ASAngle(180,
            AngleSystemType
                .Degree); // static read only ASAngle 180 which is a initializer
        public static readonly ASAngle Angle270 = new ASAngle(270,
            AngleSystemType
                .Degree); // static read only ASAngle 270 which is a initializer
        public static readonly ASAngle Angle360 = new ASAngle(360,
            AngleSystemType
                .Degree); // static read only ASAngle 360 which is a initializer


        /// <summary>
        /// These static fields are set in declaration order, and the constants they use are
        /// compile-time values, so the order has no effect on them.
        /// </summary>
        public static readonly ASAngle AngleZero = new ASAngle(s_AngZero_Radian);
        public static readonly ASAngle AnglePiHalf = new ASAngle(s_AngPiHalf_Radian);
        public static readonly ASAngle AnglePi = new ASAngle(s_AngPi_Radian);
        public static readonly ASAngle AngleThreePiHalf = new ASAngle(s_AngThreePiHalf_Radian);
        public static readonly ASAngle AngleTwoPi = new ASAngle(s_AngTwoPi_Radian);

        /// <summary>
        /// The value is stored in the unit given by m_AngleType and is not normalized when it is
        /// set.
        /// </summary>
        private double m_Angle;
        private AngleSystemType m_AngleType;

        private const long s_ZeroDegree = 0;
        private const long s_090_Degree = 90;
        private const long s_180_Degree = 180;
        private const long s_270_Degree = 270;
        private const long s_360_Degree = 360;

        private const double s_AngZero_Radian = 0.0;
        private const double s_AngPiHalf_Radian = Math.PI / 2;
        private const double s_AngPi_Radian = Math.PI;
        private const double s_AngThreePiHalf_Radian = 3 * Math.PI / 2;
        private const double s_AngTwoPi_Radian = 2 * Math.PI;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="type">Type of angle (Degree or Radian)</param>
        public ASAngle(AngleSystemType type = AngleSystemType.Degree)
        {
            m_Angle = 0;
            m_AngleType = type;
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="angleVal">see type</param>
        /// <param name="type">Type of angle (Degree or Radian)</param>
        public ASAngle(double angleVal, AngleSystemType type = AngleSystemType.Radian)
        {
            // A struct constructor must assign every field before it calls an instance method such
            // as SetAngleValue.
            m_Angle = 0;
            m_AngleType = AngleSystemType.Radian;
            SetAngleValue(angleVal, type);
        }

        /// <summary>
        /// Readonly Type of angle
        /// </summary>
        public AngleSystemType AngleType => m_AngleType;

        /// <summary>
        /// Returns the angle in radian
        /// </summary>
        public double Radian
        {
            get => GetAngleValue(AngleSystemType.Radian);
            // The setter takes the value as radians and also switches the stored unit to radians.
            set => SetAngleValue(value);
        }

        /// <summary>
        /// returns the angle in degree
        /// </summary>
        public double Degree
        {
            get => GetAngleValue(AngleSystemType.Degree);
            set => SetAngleValue(value, AngleSystemType.Degree);
        }

        /// <summary>
        /// Returns the angle in degree as integer value
        /// </summary>
        public long Degree_i
        {
            // The getter rounds to the nearest whole degree, so 359.6 degrees gives 360.
            get => (long)Math.Round(GetAngleValue(AngleSystemType.Degree));
            set => SetAngleValue(value, AngleSystemType.Degree);
        }

        /// <summary>
        /// Returns an angle that is reverse to the curr angle.
        /// </summary>
        public double RadianRev
        {
            // This reads the angle without wrapping it, so a stored 7 rad in radians comes back as
            // 7.
            get => GetAngleValue(AngleSystemType.Radian, bModulus: false);
            set => SetAngleValue(value);
        }

        /// <summary>
        /// Returns an angle that is reverse to the curr angle.
        /// </summary>
        public double DegreeRev
        {
            get => GetAngleValue(AngleSystemType.Degree, bModulus: false);
            set => SetAngleValue(value, AngleSystemType.Degree);
        }

        /// <summary>
        /// Returns an angle that is reverse to the curr angle.
        /// </summary>
        public long RadianRev_i
        {
            // The cast truncates toward zero, so 3.9 rad gives 3.
            get => (long)GetAngleValue(AngleSystemType.Radian, bModulus: false);
            set => SetAngleValue(value);
        }

        /// <summary>
        /// Returns the number of revolution in the internal angle representation
        /// </summary>
        public long Revolutions
        {
            // The value is divided by one full turn in its stored unit; for a radian angle of 7,
            // 7/6.283 = 1.11, which gives 1.
            get => (long)Math.Floor(m_Angle / FullTurn);
            set
            {
                long Rev = Revolutions;
                m_Angle = (m_Angle - (Rev * FullTurn)) + (value * FullTurn);
            }
        }

        /// <summary>
        /// One full turn in the stored unit
        /// </summary>
        private double FullTurn => m_AngleType == AngleSystemType.Degree ? s_360_Degree : s_AngTwoPi_Radian;

        /// <summary>
        /// Wraps a value into [0, turn)
        /// </summary>
        private static double WrapAngle(double value, double turn)
        {
            double r = value - (Math.Floor(value / turn) * turn);
            return r >= turn ? r - turn : r;
        }

        /// <summary>
        /// Returns the angle in the requested type
        /// </summary>
        /// <param name="type">AngleSystemType</param>
        /// <returns>double</returns>
        public double GetAngleValue(AngleSystemType type)
        {
            // The modulus path is used by default, but it only takes effect when the stored unit
            // differs from the one requested.
            return GetAngleValue(type, true);
        }

        /// <summary>
        /// Returns the angle in the requested type
        /// </summary>
        /// <param name="type">AngleSystemType</param>
        /// <param name="bModulus">if true value will be computed to physical magnitude
        /// e.g. [-1/2PI...2PI] => [0 ... 2PI] or [-180...360] => [0...360]
        /// </param>
        /// <returns>double</returns>
        public double GetAngleValue(AngleSystemType type, bool bModulus)
        {
            if (m_AngleType == type)
            {
                // Here the stored value is returned without wrapping, even when bModulus is true.
                return m_Angle;
            }
            else if (type == AngleSystemType.Radian &&
                     m_AngleType == AngleSystemType.Degree)
            {
                return ConvertDegree2Radian(m_Angle, bModulus);
            }
            else if (type == AngleSystemType.Degree &&
                     m_AngleType == AngleSystemType.Radian)
            {
                return ConvertRadian2Degree(m_Angle, bModulus);
            }
            else if (type == AngleSystemType.North)
            {
                // A course: degrees measured clockwise from north, as the spherical courses are kept.
                return GetAngleValue(AngleSystemType.Degree, bModulus);
            }

            // This is reached only when the enum holds a value other than Degree, Radian or North.
            throw new System.ArgumentException("Illegal angle system type " + type +
                                               " specified");
        }

        /// <summary>
        /// Sets the angle value in the given type
        /// </summary>
        /// <param name="angleVal"></param>
        public bool SetAngleValue(double angleVal,
            AngleSystemType type = AngleSystemType.Radian)
        {
            // The value is stored as given; the old unit is replaced and not converted.
            m_Angle = angleVal;
            m_AngleType = type;
            return true;
        }

        /// <summary>
        /// Returns the angle in the requested type as integer value
        /// </summary>
        /// <param name="systemType"></param>
        /// <returns>long</returns>
        public long GetAngleValue_i(AngleSystemType systemType)
        {
            return (long)GetAngleValue(systemType);
        }

        /// <summary>
        /// Returns the quadrant in which the angle pojnts to
        /// </summary>
        /// <returns></returns>
        public int GetQuadrant()
        {
            // The angle is wrapped into [0, 2*PI) before the check.
            var angle = WrapAngle(GetAngleValue(AngleSystemType.Radian), s_AngTwoPi_Radian);

            if (angle < s_AngPiHalf_Radian)
            {
                return 0;
            }
            else if (angle < s_AngPi_Radian)
            {
                return 1;
            }
            else if (angle < s_AngThreePiHalf_Radian)
            {
                return 2;
            }

            return 3;
        }

        /// <summary>
        /// Override the +operator to add angle within loops
        /// adds 2 angles (in radians)
        /// </summary>
        /// <param name="angle1"></param>
        /// <param name="angle2"></param>
        /// <returns>ASAngle</returns>
        public static ASAngle operator +(ASAngle angle1, ASAngle angle2)
        {
            // The result is in radians even when both angles are in degrees.
            return new ASAngle(angle1.Radian + angle2.Radian, AngleSystemType.Radian);
        }

        /// <summary>
        /// Override the -operator to subtract angle within loops
        /// Subtracts in radians
        /// </summary>
        /// <param name="angle1"></param>
        /// <param name="angle2"></param>
        /// <returns>ASangle</returns>
        public static ASAngle operator -(ASAngle angle1, ASAngle angle2)
        {
            return new ASAngle(angle1.Radian - angle2.Radian, AngleSystemType.Radian);
        }

        /// <summary>
        /// Override the *operator to bind a factor into the angle
        /// Multiplies in Radians.
        /// </summary>
        /// <param name="angle"></param>
        /// <param name="val"></param>
        /// <returns>ASangle</returns>
        public static ASAngle operator *(ASAngle angle, double val)
        {
            return new ASAngle(angle.Radian * val, AngleSystemType.Radian);
        }

        /// <summary>
        /// Override the /operator to bind a divider into the angle
        /// divides in Radians.
        /// </summary>
        /// <param name="angle"></param>
        /// <param name="val"></param>
        /// <returns>ASangle</returns>
        public static ASAngle operator /(ASAngle angle, double val)
        {
            return new ASAngle(angle.Radian / val, AngleSystemType.Radian);
        }

        /// <summary>
        /// Override the <operator lesser than for ASAngle
        /// computes in radians
        /// </summary>
        /// <param name="angle1"></param>
        /// <param name="angle2"></param>
        /// <returns>bool</returns>
        public static bool operator <(ASAngle angle1, ASAngle angle2)
        {
            return angle1.Radian < angle2.Radian;
        }

        /// <summary>
        /// Override the <= operator for ASangle
        /// computes in radians
        /// </summary>
        /// <param name="angle1"></param>
        /// <param name="angle2"></param>
        /// <returns>bool</returns>
        public static bool operator <=(ASAngle angle1, ASAngle angle2)
        {
            return angle1.Radian <= angle2.Radian;
        }

        /// <summary>
        /// Override the ==Operator for the ASangle class
        /// computes in radians
        /// </summary>
        /// <param name="angle1"></param>
        /// <param name="angle2"></param>
        /// <returns>bool</returns>
        public static bool operator ==(ASAngle angle1, ASAngle angle2)
        {
            // double.Epsilon is the smallest positive double, so this is in effect an exact
            // comparison of the radian values.
            return Math.Abs(angle1.Radian - angle2.Radian) < double.Epsilon;
        }

        /// <summary>
        /// Override the != Operator for the ASangle class
        /// computes in radians
        /// </summary>
        /// <param name="angle1"></param>
        /// <param name="angle2"></param>
        /// <returns>bool</returns>
        public static bool operator !=(ASAngle angle1, ASAngle angle2)
        {
            return Math.Abs(angle1.Radian - angle2.Radian) >= double.Epsilon;
        }

        /// <summary>
        /// Override the > operator for the ASangle class
        /// computes in radians
        /// </summary>
        /// <param name="angle1"></param>
        /// <param name="angle2"></param>
        /// <returns>bool</returns>
        public static bool operator >(ASAngle angle1, ASAngle angle2)
        {
            return angle1.Radian > angle2.Radian;
        }

        /// <summary>
        /// Override the >= operator>= for the ASAngle class
        /// computes in radians
        /// </summary>
        /// <param name="angle1"></param>
        /// <param name="angle2"></param>
        /// <returns>bool</returns>
        public static bool operator >=(ASAngle angle1, ASAngle angle2)
        {
            return angle1.Radian >= angle2.Radian;
        }

        /// <summary>
        /// bool Equals of the ASAngle class
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(IAngle other)
        {
            // The Radian values are compared, as == does, and other must not be null.
            return Math.Abs(Radian - other.Radian) <= double.Epsilon;
        }

        /// <summary>
        /// Override the bool Equals of the ASAngle class
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            if (obj is IAngle)
            {
                return Equals(obj as IAngle);
            }

            return base.Equals(obj);
        }

        /// <summary>
        /// Override the GetHashCode of the ASAngle class
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // The hash matches Equals because both use Radian.
            return Radian.GetHashCode();
        }

        /// <summary>
        /// Computes an angle in Degree into rad
        /// </summary>
        /// <param name="angle"></param>
        /// <param name="bModulus"></param>
        public static double ConvertDegree2Radian(double angle, bool bModulus = false)
        {
            if (bModulus)
            {
                // Math.Floor gives the revolution below the value, so -450 degrees gives -2
                // revolutions and leaves 270 degrees, which becomes 3*PI/2.
                long Revolutions = (long)Math.Floor(angle / s_360_Degree);
                double AdjustedDegree = angle - (Revolutions * 360);
                return s_AngTwoPi_Radian * (AdjustedDegree / 360.0);
            }

            return s_AngTwoPi_Radian * (angle / 360.0);
        }

        /// <summary>
        /// Computes an angle in radian into degree
        /// </summary>
        /// <param name="angle"></param>
        /// <param name="bModulus"></param>
        public static double ConvertRadian2Degree(double angle, bool bModulus = false)
        {
            if (bModulus)
            {
                // Math.Round gives the nearest revolution, so the result lies in about [-180,
                // 180]; for example, 4 rad gives 1 revolution and -2.283 rad, which is about
                // -130.8 degrees.
                double Revolutions = Math.Round(angle / s_AngTwoPi_Radian);
                double AdjRadian = angle - (Revolutions * s_AngTwoPi_Radian);
                return 360.0 * (AdjRadian / s_AngTwoPi_Radian);
            }

            return 360.0 * (angle / s_AngTwoPi_Radian);
        }
    }
}
