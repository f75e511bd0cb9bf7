/*
 * Time measurement whose base unit is Second, with comparisons tolerating 1e-4. Values can be
 * created in any of the four registered time units. Arithmetic results are rebuilt from base
 * values, so they always come back in seconds; for example 1 min + 30 s gives 90 s.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Time
{
    public class ASTime : Measurement<ITimeUnit>
    {
        private static readonly double sr_Precision;


        static ASTime()
        {
            sr_Precision = Math.Pow(10, -4);

            // Registers each abbreviation against ASTime and its unit class, once, when the type
            // is first used.
            registerUnit(new Millisecond().Abrevation, typeof(ASTime), typeof(Millisecond));
            registerUnit(new Second().Abrevation, typeof(ASTime), typeof(Second));
            registerUnit(new Minute().Abrevation, typeof(ASTime), typeof(Minute));
            registerUnit(new Hour().Abrevation, typeof(ASTime), typeof(Hour));
        }

        public override Type BaseUnit
        {
            get { return typeof(Second); }
        }

        private ASTime(double value, ITimeUnit type)
            : base(value, type)
        {
        }

        private ASTime(double value)
            : base(value)
        {
        }

        public ASTime()
            : base(0)
        {
        }

        /// <summary>
        /// A new instance on each read, so changing one result through BaseValue or Unit leaves
        /// later ones at zero.
        /// </summary>
        public static ASTime Zero { get { return new ASTime(); } }

        public static ASTime operator +(ASTime l1, ASTime l2)
        {
            // A null right operand counts as zero.
            return new ASTime(l1.toBase() + (l2 != null ? l2.toBase() : 0));
        }


        public static ASTime operator *(ASTime l1, double scalar)
        {
            // Scales the base value, e.g. 2 min × 3 gives 360 s.
            return new ASTime(l1.toBase() * scalar);
        }


        public static ASTime operator /(ASTime l1, double scalar)
        {
            // A zero scalar gives infinity or NaN, not an exception.
            return new ASTime(l1.toBase() / scalar);
        }


        public static ASTime operator -(ASTime l1, ASTime l2)
        {
            return new ASTime(l1.toBase() - l2.toBase());
        }


        public static ASTime Create<T>(double value) where T : ITimeUnit, new()
        {
            T unitType = new T();
            return new ASTime(value, unitType);
        }


        public static ASTime Create(double value, ITimeUnit unit)
        {
            return new ASTime(value, unit);
        }

        public System.TimeSpan AsTimeSpan()
        {
            // Fractions of a second are kept: 1.9 s stays 1.9 s. Values beyond the TimeSpan
            // range throw.
            return TimeSpan.FromTicks(checked((long)(In<Second>() * TimeSpan.TicksPerSecond)));
        }

        public TimeSpan TimeSpan { get { return AsTimeSpan(); } }

        public override double Precision { get { return sr_Precision; } }
    }
}
