/*
 * Holds a value in any IUnit, defaulting to the unit-less unit, for code that works across unit
 * kinds. Its base unit follows the unit it currently holds, and comparisons tolerate differences
 * up to 1e-15.
 */
namespace SelnoTix.Utility.ASUnits
{
    using System;
    using NoUnit;


    public class ASGenericMeasurement : Measurement<IUnit>
    {
        private static double s_Precision;


        static ASGenericMeasurement()
        {
            s_Precision = Math.Pow(10, -15);
            // Runs once, when the type is first used, pairing the unit-less abbreviation with this
            // class and UnitLess.
            registerUnit(new UnitLess().Abrevation, typeof(ASGenericMeasurement), typeof(UnitLess));
        }


        public ASGenericMeasurement(double value, IUnit iUnit)
            :
            base(value, iUnit)
        {
        }

        public static ASGenericMeasurement Create(double value)
        {
            return new ASGenericMeasurement(value, new UnitLess());
        }


        public ASGenericMeasurement() : base(0, new UnitLess())
        {
        }

        /// <summary>
        /// Read from the current unit, so two generic measurements compare only when their units
        /// share a base type.
        /// </summary>
        public override Type BaseUnit { get { return Unit.BaseType; } }


        public static Measurement<IUnit> CreateWithNoUnit(double value)
        {
            return new ASGenericMeasurement(value, new UnitLess());
        }

        public override double Precision { get { return s_Precision; } }
    }
}
