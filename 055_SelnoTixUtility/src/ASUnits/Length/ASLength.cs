/*
 * Represents a length as a serializable Measurement over ILengthUnit, with the meter as base unit
 * and a precision of 10^-6. The static constructor registers the abbreviations of centimeter,
 * feet, meter, kilometer and nautical mile with Measurement. Addition, subtraction and scaling
 * convert operands with toBase and wrap the number through the value-only constructor. Null
 * operands are handled before any conversion. The ordering operators defer to the inherited
 * CompareTo.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Length
{
    //http://www.edugyan.in/2011/09/simulation-of-atmospheric-variation-of.html
    [Serializable()]
    public class ASLength : Measurement<ILengthUnit>
    {
        static double s_Precision;

        #region construction, destruction
        /// <summary>
        /// Protected so that derived length types can reuse them; other code goes through Create,
        /// Create&lt;T&gt; or the public parameterless constructor.
        /// </summary>
        protected ASLength(double value, ILengthUnit type)
            : base(value, type)
        {
        }

        protected ASLength(double value)
            : base(value)
        {
        }

        public ASLength()
            : base(0)
        { }

        static ASLength()
        {
            s_Precision = Math.Pow(10, -6);
            Measurement.registerUnit(new Centimeter().Abrevation, typeof(ASLength), typeof(Centimeter));
            Measurement.registerUnit(new Feet().Abrevation, typeof(ASLength), typeof(Feet));
            Measurement.registerUnit(new Meter().Abrevation, typeof(ASLength), typeof(Meter));
            Measurement.registerUnit(new Kilometer().Abrevation, typeof(ASLength), typeof(Kilometer));
            Measurement.registerUnit(new NauticalMile().Abrevation, typeof(ASLength), typeof(NauticalMile));
        }
        #endregion

        /// <summary>
        /// Each read returns a new zero instance rather than a shared one, unlike the static
        /// ASMass.Zero field.
        /// </summary>
        public static ASLength Zero
        {
            get
            {
                return new ASLength();
            }
        }

        #region operator overloading
        public static ASLength operator +(ASLength l1, ASLength l2)
        {
            #region null checks
            // When only one side is null the other is returned as the sum, and two nulls give a
            // new zero length.
            if (l1 == (ASLength)null)
            {
                if (l2 != (ASLength)null)
                {
                    return l2;
                }
                return new ASLength();
            }
            if (l2 == (ASLength)null)
            {
                return l1;
            }
            #endregion

            // Both operands are reduced with toBase before adding, so lengths held in different
            // units can be combined.
            return new ASLength(l1.toBase() + l2.toBase());
        }

        public static bool operator <(ASLength l1, ASLength l2)
        {
            // Only the sign of CompareTo is used, so any negative or positive result works.
            return l1.CompareTo(l2) < 0;
        }

        public static bool operator >(ASLength l1, ASLength l2)
        {
            return l1.CompareTo(l2) > 0;
        }

        public static bool operator <=(ASLength l1, ASLength l2)
        {
            return l1.CompareTo(l2) <= 0;
        }

        public static bool operator >=(ASLength l1, ASLength l2)
        {
            return l1.CompareTo(l2) >= 0;
        }

        public static ASLength operator *(ASLength l1, double scalar)
        {
            if (l1 == (ASLength)null)
                return new ASLength();
            return new ASLength(l1.toBase() * scalar);
        }

        public static ASLength operator /(ASLength l1, double scalar)
        {
            if (l1 == (ASLength)null)
            {
                return new ASLength();
            }

            // Scalars whose magnitude is at most double.Epsilon, that is zero or the smallest
            // subnormal, raise DivideByZeroException instead of yielding an infinite or NaN
            // length.
            if (Math.Abs(scalar) <= double.Epsilon)
            {
                throw new DivideByZeroException("ASLength zero division");
            }

            return new ASLength(l1.toBase() / scalar);
        }

        public static ASLength operator -(ASLength l1, ASLength l2)
        {
            if (l1 == (ASLength)null)
            {
                if (l2 != (ASLength)null)
                {
                    return l2;
                }
                return new ASLength();
            }
            if (l2 == (ASLength)null)
            {
                return l1;
            }

            return new ASLength(l1.toBase() - l2.toBase());
        }
        #endregion

        #region factory

        public static ASLength Create<T>(double value) where T : ILengthUnit, new()
        {
            T type = new T();
            // new T() creates the unit on each call; Create<Feet>(100) is a length of 100 ft.
            return new ASLength(value, type);
        }

        /// <summary>
        /// Takes the unit first and the value second, the reverse of ASMass.Create.
        /// </summary>
        public static ASLength Create(ILengthUnit unit, double value)
        {
            return new ASLength(value, unit);
        }

        #endregion

        public override Type BaseUnit
        {
            get
            {
                // Meter matches the BaseType that every length unit here reports.
                return typeof(Meter);
            }
        }

        public override double Precision
        {
            get
            {
                return ASLength.s_Precision;
            }
        }
    }

}
