/*
 * Holds a speed value together with its unit, where the unit pairs a length unit with a time unit
 * and the base is metres per second. A value in any other unit comes only through the Create
 * overloads, because the value-taking constructor is private.
 */
using System;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Utility.ASUnits.Speed
{
    /// <summary>
    /// Speed measurement with metres per second as its base unit.
    /// </summary>
    [Serializable]
    public class ASSpeed : Measurement<ASSpeedUnit>
    {
        /// <summary>
        /// One millionth (10 to the power -6), exposed through Precision.
        /// </summary>
        static readonly double sr_Precision = Math.Pow(10, -6);

        public ASSpeed()
            : base(0)
        {
        }

        private ASSpeed(double value, ASSpeedUnit unit)
            : base(value, unit)
        {
        }

        public static ASSpeed Zero()
        {
            // Each call builds a new instance, so callers never share one zero.
            return new ASSpeed();
        }

        public static ASSpeed Create(double value, ILengthUnit lengthUnit, ITimeUnit timeUnit)
        {
            return new ASSpeed(value, new ASSpeedUnit(lengthUnit, timeUnit));
        }

        public static ASSpeed Create(double value, ASSpeedUnit unit)
        {
            return new ASSpeed(value, unit);
        }

        public override Type BaseUnit { get { return typeof(ASSpeedUnit); } }

        public override double Precision { get { return sr_Precision; } }
    }
}
