/*
 * Represents a pressure as a serializable Measurement over IPressureUnit, with the pascal as base
 * unit and a precision of 10^-2. The static constructor registers only the pascal abbreviation.
 * Arithmetic operators convert operands with toBase and wrap the number through the value-only
 * constructor. ASFlightLevel derives from this class to store its levels.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Pressure
{
    [Serializable()]
    public class ASPressure : Measurement<IPressureUnit>
    {
        static readonly Double sr_Precision = Math.Pow(10, -2);

        #region construction, destruction
        static ASPressure()
        {
            Measurement.registerUnit(new Pascal().Abrevation, typeof(ASPressure), typeof(Pascal));
        }

        public ASPressure()
            : base(0)
        { }

        protected ASPressure(double value)
            : base(value)
        {
        }

        /// <summary>
        /// Protected, so other code builds pressure values through Create or Create&lt;T&gt;.
        /// </summary>
        protected ASPressure(double value, IPressureUnit type)
            : base(value, type)
        {
        }

        public static ASPressure Create<T>(double value) where T : IPressureUnit, new()
        {
            T type = new T();
            return new ASPressure(value, type);
        }

        /// <summary>
        /// Takes the unit first and the value second, the same order as ASLength.Create.
        /// </summary>
        public static ASPressure Create(IPressureUnit unit, double value)
        {
            return new ASPressure(value, unit);
        }
        #endregion

        #region operator overloading
        public static ASPressure operator +(ASPressure l1, ASPressure l2)
        {
            return new ASPressure(l1.toBase() + l2.toBase());
        }

        public static ASPressure operator *(ASPressure l1, double scalar)
        {
            return new ASPressure(l1.toBase() * scalar);
        }

        public static ASPressure operator /(ASPressure l1, double scalar)
        {
            return new ASPressure(l1.toBase() / scalar);
        }

        public static ASPressure operator -(ASPressure l1, ASPressure l2)
        {
            return new ASPressure(l1.toBase() - l2.toBase());
        }
        #endregion

        public override Type BaseUnit
        {
            get
            {
                return typeof(Pascal);
            }
        }

        public override double Precision
        {
            get
            {
                return sr_Precision;
            }
        }

        public static ASPressure StandardPressure
        {
            get
            {
                // A new 1013.25 hPa value is built on every read, so each caller gets its own
                // instance.
                return ASPressure.Create<HectoPascal>(1013.25);
            }
        }

    }
}
