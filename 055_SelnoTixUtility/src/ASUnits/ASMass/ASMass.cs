/*
 * Represents a mass as a Measurement over IMassUnit whose base unit is the kilogram. The static
 * constructor fills the shared Zero and Infinity values, sets a precision of 10^-6 and registers
 * the gram, kilogram and pound abbreviations with Measurement. Arithmetic operators convert each
 * operand with toBase, combine the numbers and wrap the result through the value-only constructor.
 * A null operand gives a new zero mass instead. Equality and ordering all route through Compare,
 * which ranks two masses by the values In<Pound>(6) returns for them.
 */
using System;
using System.IO;

namespace SelnoTix.Utility.ASUnits.ASMass
{
    public class ASMass : Measurement<IMassUnit>
    {
        /// <summary>
        /// Set by the static constructor through the parameterless constructor, so it holds 0;
        /// Infinity holds positive infinity in kilograms.
        /// </summary>
        public static ASMass Zero;
        public static ASMass Infinity;
        static double s_Precision;

        #region construction, destruction
        private ASMass(double value, IMassUnit unit)
            : base(value, unit)
        {
        }

        private ASMass(double value)
            : base(value)
        {
        }

        public ASMass()
            : base(0)
        { }

        /// <summary>
        /// Runs once before ASMass is first used; each registration ties a unit's abbreviation,
        /// such as "kg", to ASMass and that unit's type.
        /// </summary>
        static ASMass()
        {
            ASMass.Zero = Create();
            ASMass.Infinity = ASMass.Create<Kilogram>(double.PositiveInfinity);
            s_Precision = Math.Pow(10, -6);
            Measurement.registerUnit(new Gram().Abrevation, typeof(ASMass), typeof(Gram));
            Measurement.registerUnit(new Kilogram().Abrevation, typeof(ASMass), typeof(Kilogram));
            Measurement.registerUnit(new Pound().Abrevation, typeof(ASMass), typeof(Pound));
        }
        #endregion

        #region operators
        public static ASMass operator +(ASMass l1, ASMass l2)
        {
            // These null tests go through the overloaded ==, which handles null itself; if either
            // side is null the result is a zero mass rather than the other operand.
            if (l1 == null || l2 == null)
                return ASMass.Create();

            // Both operands are reduced with toBase before adding, so masses held in grams and in
            // pounds can be combined; the sum is built from that base number.
            return new ASMass(l1.toBase() + l2.toBase());
        }

        public static ASMass operator *(ASMass l1, double scalar)
        {
            if (l1 == null)
                return ASMass.Create();

            return new ASMass(l1.toBase() * scalar);
        }

        public static ASMass operator /(ASMass l1, double scalar)
        {
            if (l1 == null)
                return ASMass.Create();

            return new ASMass(l1.toBase() / scalar);
        }

        public static ASMass operator -(ASMass l1, ASMass l2)
        {
            if (l1 == null || l2 == null)
                return ASMass.Create();

            return new ASMass(l1.toBase() - l2.toBase());
        }

        public static bool operator !=(ASMass l1, ASMass l2)
        {
            // Defined as the negation of ==, so its null handling and the Compare rule carry over
            // unchanged.
            if (l1 == l2)
                return false;
            else
                return true;
        }

        public static bool operator ==(ASMass l1, ASMass l2)
        {
            #region null checks
            // The casts to object make these plain reference tests; writing l1 == null here would
            // call this same operator again and recurse.
            if ((object)l1 == null && (object)l2 == null)
                return true;

            if ((object)l1 == null)
                return false;

            if ((object)l2 == null)
                return false;
            #endregion

            // Two non-null masses are equal only when Compare returns exactly 0.
            if (ASMass.Compare(l1, l2) == 0)
                return true;
            else
                return false;
        }

        public static bool operator <(ASMass l1, ASMass l2)
        {
            if (l1 == l2)
                return false;

            if (ASMass.Compare(l1, l2) == -1)
                return true;
            else
                return false;
        }

        public static bool operator >(ASMass l1, ASMass l2)
        {
            if (l1 == l2)
                return false;

            if (ASMass.Compare(l1, l2) == 1)
                return true;
            else
                return false;
        }

        public static bool operator >=(ASMass l1, ASMass l2)
        {
            if (l1 == l2)
                return true;

            if (l1 > l2)
                return true;
            else
                return false;
        }

        public static bool operator <=(ASMass l1, ASMass l2)
        {
            if (l1 == l2)
                return true;

            if (l1 < l2)
                return true;
            else
                return false;
        }

        public static int Compare(ASMass mass1, ASMass mass2)
        {
            // Each mass is read through In<Pound>(6), and the two numbers are then compared
            // exactly, so masses stored in different units are ranked by these converted values.
            double m1 = mass1.In<Pound>(6);
            double m2 = mass2.In<Pound>(6);

            if (m1 == m2)
                return 0;
            // Results are limited to 1, 0 and -1; the < and > operators test for these exact
            // values, so any other return value would break them.
            if (m1 > m2)
            {
                return 1;
            }

            return -1;

        }
        #endregion

        #region factory

        /// <summary>
        /// A fresh unit instance is made with new T() on each call; Create&lt;Gram&gt;(500) holds
        /// 500 in grams.
        /// </summary>
        public static ASMass Create<T>(double value) where T : IMassUnit, new()
        {
            T type = new T();
            return new ASMass(value, type);
        }

        public static ASMass Create()
        {
            return new ASMass();
        }

        public static ASMass Create(double value, IMassUnit unit)
        {
            return new ASMass(value, unit);
        }
        #endregion

        /// <summary>
        /// Kilogram matches the BaseType that every mass unit here reports.
        /// </summary>
        public override Type BaseUnit
        {
            get
            {
                return typeof(Kilogram);
            }
        }

        public override double Precision
        {
            get
            {
                return ASMass.s_Precision;
            }
        }
    }
}
