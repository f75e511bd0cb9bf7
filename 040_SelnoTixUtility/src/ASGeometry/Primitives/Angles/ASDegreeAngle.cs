using System;

namespace SelnoTix.Utility.ASGeometry.Primitives.Angles
{
    [Serializable()]
    public struct ASDegreeAngle : IAngle
    {
        /// <summary>
        /// The value is kept in whole degrees; any fraction given to a setter is dropped.
        /// </summary>
        private long m_Angle;

        private const long s_ZeroDegree = 0;
        private const long s_090_Degree = 90;
        private const long s_180_Degree = 180;
        private const long s_270_Degree = 270;
        private const long s_360_Degree = 360;

        private const double s_AngTwoPi_Radian = 2 * Math.PI;

        public ASDegreeAngle(long angleVal)
        {
            m_Angle = 0;
            SetAngleValue(angleVal, AngleSystemType.Degree);
        }

        /// <summary>
        /// Returns the type of angle system
        /// </summary>
        public AngleSystemType AngleType => AngleSystemType.Degree;

        /// <summary>
        /// Returns the angle in radians
        /// </summary>
        public double Radian
        {
            get => GetAngleValue(AngleSystemType.Radian);
            set => SetAngleValue(value);
        }

        /// <summary>
        /// Returns the angle in degrees
        /// </summary>
        public double Degree
        {
            // C# % keeps the sign, so -90 stays -90 and 450 becomes 90.
            get => m_Angle % 360.0;
            set => SetAngleValue(value, AngleSystemType.Degree);
        }

        /// <summary>
        /// Returns the long value of the angle in degree
        /// </summary>
        public long Degree_i
        {
            get => m_Angle % s_360_Degree;
            set => m_Angle = value % s_360_Degree;
        }

        /// <summary>
        /// Returns an angle that is reverse to the curr
        /// angle in radian.
        /// </summary>
        public double RadianRev
        {
            // The getter returns the radian value without the modulus.
            get => ConvertDegree2Radian(m_Angle, bModulus: false);
            set => SetAngleValue((long)value);
        }

        /// <summary>
        /// Returns an angle that is reverse to the curr
        /// angle in radian.
        /// </summary>
        public double DegreeRev
        {
            get => m_Angle;
            set => SetAngleValue((long)value, AngleSystemType.Degree);
        }

        /// <summary>
        /// Returns an angle that is reverse to the curr angle.
        /// in radian.
        /// </summary>
        public long RadianRev_i
        {
            get => GetAngleValue(AngleSystemType.Radian, bModulus: false);
            set => SetAngleValue(value);
        }

        /// <summary>
        /// Returns the number of revolutions in the
        /// angle representation.
        /// </summary>
        public long Revolutions
        {
            get => (m_Angle / s_360_Degree);

            // The remainder is taken before m_Angle is assigned, so the old remainder is used.
            set => m_Angle = (m_Angle % s_360_Degree) + (value * s_360_Degree);
        }

        /// <summary>
        /// Returns the angle in the requested type
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        public double GetAngleValue(AngleSystemType type)
        {
            if (type == AngleSystemType.Radian)
            {
                return ConvertDegree2Radian(m_Angle, bModulus: true);
            }

            return GetAngleValue(type, bModulus: true);
        }

        /// <summary>
        /// Returns the angle in the requested type
        /// </summary>
        /// <param name="type"></param>
        /// <param name="bModulus"></param>
        /// <returns></returns>
        public long GetAngleValue(AngleSystemType type, bool bModulus)
        {
            if (type == AngleSystemType.Degree)
            {
                if (bModulus)
                {
                    return m_Angle % s_360_Degree;
                }
                else
                {
                    return m_Angle;
                }
            }
            else //(type == AngleSystemType.Radian)
            {
                // Casting the radian value to long truncates it to 0 to 6 whole radians.
                return (long)ConvertDegree2Radian(m_Angle, bModulus);
            }
        }

        /// <summary>
        /// Sets the angle in angle value
        /// </summary>
        /// <param name="angleVal"></param>
        /// <param name="type"></param>
        public bool SetAngleValue(double angleVal,
            AngleSystemType type = AngleSystemType.Radian)
        {
            if (type == AngleSystemType.Degree)
            {
                m_Angle = (long)angleVal;
            }
            else
            {
                // The fraction of a degree is dropped when the scaled value is cast to long;
                // for example, 7 rad / 6.283 = 1.11, which gives 401.
                m_Angle = (long)(s_360_Degree * (angleVal / s_AngTwoPi_Radian));
            }

            return true;
        }

        /// <summary>
        /// Returns the angle in the requested integer representation
        /// </summary>
        /// <param name="systemType"></param>
        /// <returns></returns>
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
            // The value comes from m_Angle % 360, so a negative angle is moved up by a full
            // turn before the quadrant is chosen.
            var angle = GetAngleValue(AngleSystemType.Degree);
            if (angle < s_ZeroDegree)
            {
                angle += s_360_Degree;
            }

            if (angle < s_090_Degree)
            {
                return 0;
            }
            else if (angle < s_180_Degree)
            {
                return 1;
            }
            else if (angle < s_270_Degree)
            {
                return 2;
            }

            return 3;
        }

        #region Methods

        #region converting

        /// <summary>
        /// Computes an angle in Degree into radian
        /// </summary>
        /// <param name="angle"></param>
        /// <param name="bModulus"></param>
        public static double ConvertDegree2Radian(double angle, bool bModulus)
        {
            if (bModulus)
            {
                // This gives the number of whole turns; for 450,
                // Revolutions = 1, which leaves 450 - 360 = 90.
                long Revolutions = ((long)angle) / s_360_Degree;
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
        public static long ConvertRadian2Degree(double angle, bool bModulus)
        {
            if (bModulus)
            {
                // Subtracting 0.5 before rounding gives the floor of the turn count for most
                // inputs.
                double Revolutions = Math.Round((angle / s_AngTwoPi_Radian) - 0.5);
                double AdjRadian = angle - (Revolutions * s_AngTwoPi_Radian);
                // Only the fraction of a degree is dropped when the result is cast to long.
                return (long)(s_360_Degree * (AdjRadian / s_AngTwoPi_Radian));
            }

            return (long)(s_360_Degree * (angle / s_AngTwoPi_Radian));
        }

        #endregion

        #endregion
    }
}
