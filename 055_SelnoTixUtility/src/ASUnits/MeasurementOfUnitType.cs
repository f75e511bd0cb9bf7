/*
 * Generic base for a value paired with its current unit, on which typed measurements such as
 * ASTime build. Conversion always passes through the base unit: toBase divides the stored value by
 * the unit's BaseRatio, and the target's BaseRatio multiplies it back. So 90 min becomes 90 /
 * (1/60) = 5400 s and then 5400 × 1/3600 = 1.5 hr. CompareTo underlies the relational operators,
 * == and Equals, and it tolerates differences up to the Precision each subclass supplies. Parsing
 * passes the text to helpers of the non-generic base and lets the parsed unit create the
 * measurement.
 */
namespace SelnoTix.Utility.ASUnits
{
    using System;
    using System.Globalization;
    using System.Text.RegularExpressions;

    [Serializable]
    public abstract class Measurement<UnitType>
        :
        Measurement,
        IComparable,
        IMeasurement
        where UnitType : IUnit
    {
        /// <summary>
        /// Stored in the current unit m_Unit; BaseValue reads and writes this raw number, not a
        /// base-unit value.
        /// </summary>
        protected double m_Value;

        /// <summary>
        /// Replacing it through Unit keeps m_Value, so the same number is then read in the new
        /// unit; ConvertTo changes the unit and keeps the quantity.
        /// </summary>
        protected IUnit m_Unit;

        /// <summary>
        /// Creates the unit from the BaseUnit type, so that type needs a public parameterless
        /// constructor. The BaseUnit override runs here, before the derived constructor body, so it
        /// must not rely on instance state.
        /// </summary>
        protected Measurement(double value)
        {
            m_Value = value;
            m_Unit = (IUnit) Activator.CreateInstance(BaseUnit);
        }

        protected Measurement(double value, IUnit unit)
        {
            m_Value = value;
            m_Unit = unit;
        }

        public double BaseValue
        {
            get { return m_Value; }
            set { m_Value = value; }
        }

        public IUnit Unit
        {
            get { return m_Unit; }
            set { m_Unit = value; }
        }

        public abstract Type      BaseUnit { get; }
        public abstract double Precision { get; }


        /// <summary>
        /// Returns true with no change when the unit types match, and false, rather than throwing,
        /// when they are incompatible.
        /// </summary>
        public bool ConvertTo(IUnit unitType)
        {
            if (unitType.GetType() == Unit.GetType()) return true;
            if (!isCompatible(m_Unit, unitType)) return false;

            // The new value is computed before m_Unit is replaced, because In reads the old unit
            // through toBase; e.g. 120 s to Minute gives 120 × 1/60 = 2.
            double newValue = In(unitType, -1);
            m_Unit = unitType;
            m_Value = newValue;
            return true;
        }

        public double In<T>() where T : UnitType, new()
        {
            // An incompatible target unit throws instead of giving a value; the result is not
            // rounded.
            if (!isCompatible(m_Unit, new T())) throw new Exception(TextResources.ERR_IMPOSSIBLE_CONVERSION);
            return toBase()*new T().BaseRatio;
        }


        /// <summary>
        /// A roundingDecimals of -1 means no rounding. Any other value goes to Math.Round as the number of
        /// decimals, so it must be between 0 and 15.
        /// </summary>
        public double In(IUnit unit, int roundingDecimals = -1)
        {
            if (!isCompatible(m_Unit, unit)) throw new Exception(TextResources.ERR_IMPOSSIBLE_CONVERSION);

            if (roundingDecimals == -1) return toBase()*unit.BaseRatio;
            else return Math.Round(toBase()*unit.BaseRatio, roundingDecimals);
        }

        public double In<T>(int precision) where T : UnitType, new()
        {
            if (!isCompatible(m_Unit, new T())) throw new Exception(TextResources.ERR_IMPOSSIBLE_CONVERSION);
            // Rounding is always applied here, so precision goes straight to Math.Round and must
            // be between 0 and 15.
            return Math.Round(toBase()*new T().BaseRatio, precision);
        }


        public Measurement<IUnit> AsGenericMeasurement()
        {
            // Same value and unit, with no conversion; the copy's BaseUnit then comes from the
            // unit's BaseType, and its tolerance is 1e-15 instead of this type's Precision.
            Measurement<IUnit> newMeasurement = new ASGenericMeasurement(m_Value, m_Unit);
            return newMeasurement;
        }


        // ------- Operators ----------------

        public static Measurement<SelnoTix.Utility.ASUnits.Composite.ICompositeUnit> Multiply<UnitType1, UnitType2>(Measurement<UnitType1> m1,
                                                                                                                       Measurement<UnitType2> m2)
            where UnitType1 : IUnit
            where UnitType2 : IUnit
        {
            if (m1 == null) throw new ArgumentNullException("m1", "Null measurement specified");
            if (m2 == null) throw new ArgumentNullException("m2", "Null measurement specified");

            // The casts assume each stored unit is of the declared unit type; a unit of another
            // type set through the Unit property makes them throw InvalidCastException.
            var theUnit =
                new SelnoTix.Utility.ASUnits.Composite.ASCompositeUnit<UnitType1, UnitType2>((UnitType1) m1.Unit, (UnitType2) m2.Unit,
                                                                                               SelnoTix.Utility.ASUnits.Composite.UnitCompositionType.Multiplication);
            theUnit.Reduce();
            // Stored values are multiplied as they are, in their own units rather than as base
            // values, and paired with the composite unit left after Reduce.
            var newMeasurement = new Composite.ASCompositeMeasurement<UnitType1, UnitType2>(m1.m_Value*m2.m_Value, theUnit);
            return newMeasurement;
        }


        public static Measurement<SelnoTix.Utility.ASUnits.Composite.ICompositeUnit> Divide<UnitType1, UnitType2>(Measurement<UnitType1> m1,
                                                                                                                     Measurement<UnitType2> m2)
            where UnitType1 : IUnit
            where UnitType2 : IUnit
        {
            if (m1 == null) throw new ArgumentNullException("m1", "Null measurement specified");
            if (m2 == null) throw new ArgumentNullException("m2", "Null measurement specified");
            var theUnit =
                new SelnoTix.Utility.ASUnits.Composite.ASCompositeUnit<UnitType1, UnitType2>((UnitType1) m1.Unit, (UnitType2) m2.Unit,
                                                                                               SelnoTix.Utility.ASUnits.Composite.UnitCompositionType.Division);
            theUnit.Reduce();
            // A zero divisor does not throw: double division yields infinity or NaN.
            var newMeasurement = new Composite.ASCompositeMeasurement<UnitType1, UnitType2>(m1.m_Value/m2.m_Value, theUnit);
            return newMeasurement;
        }


        /// <summary>
        /// Same-type counterpart of Multiply, for two operands with the same unit parameter.
        /// </summary>
        public static Measurement<SelnoTix.Utility.ASUnits.Composite.ICompositeUnit> operator *(Measurement<UnitType> m1, Measurement<UnitType> m2)
        {
            if (m1 == null) throw new ArgumentNullException("m1", "Null measurement specified");
            if (m2 == null) throw new ArgumentNullException("m2", "Null measurement specified");


            var theUnit =
                new SelnoTix.Utility.ASUnits.Composite.ASCompositeUnit<UnitType, UnitType>((UnitType) m1.Unit, (UnitType) m2.Unit,
                                                                                             SelnoTix.Utility.ASUnits.Composite.UnitCompositionType.Multiplication);
            theUnit.Reduce();
            var newMeasurement = new Composite.ASCompositeMeasurement<UnitType, UnitType>(m1.m_Value*m2.m_Value, theUnit);
            return newMeasurement;
        }


        /// <summary>
        /// Same-type counterpart of Divide; a zero right-hand value again gives infinity or NaN
        /// rather than an exception.
        /// </summary>
        public static Measurement<SelnoTix.Utility.ASUnits.Composite.ICompositeUnit> operator /(Measurement<UnitType> m1, Measurement<UnitType> m2)
        {
            if (m1 == null) throw new ArgumentNullException("m1", "Null measurement specified");
            if (m2 == null) throw new ArgumentNullException("m2", "Null measurement specified");

            var theUnit =
                new SelnoTix.Utility.ASUnits.Composite.ASCompositeUnit<UnitType, UnitType>((UnitType) m1.Unit, (UnitType) m2.Unit,
                                                                                             SelnoTix.Utility.ASUnits.Composite.UnitCompositionType.Division);
            theUnit.Reduce();
            var newMeasurement = new Composite.ASCompositeMeasurement<UnitType, UnitType>(m1.m_Value/m2.m_Value, theUnit);
            return newMeasurement;
        }

        /// <summary>
        /// Null sorts below any measurement: a null left side is never greater, and a non-null left
        /// side is greater than null. Non-null pairs go through CompareTo, which throws for
        /// measurements of different base units.
        /// </summary>
        public static bool operator >(Measurement<UnitType> m1, Measurement<UnitType> m2)
        {
            if (m1 == null) return false;
            if (m2 == null) return true;

            int compareResult = m1.CompareTo(m2);
            if (compareResult <= 0) return false;
            else return true;
        }


        public static bool operator <(Measurement<UnitType> m1, Measurement<UnitType> m2)
        {
            // null < x is true only when x is not null.
            if (m1 == null) return (m2 != null);
            if (m2 == null) return false;
            int compareResult = m1.CompareTo(m2);
            if (compareResult < 0) return true;
            else return false;
        }

        public static bool operator <=(Measurement<UnitType> m1, Measurement<UnitType> m2)
        {
            // A null left side counts as less than or equal to anything, including null.
            if (m1 == null) return true;
            if (m2 == null) return false;
            int compareResult = m1.CompareTo(m2);
            if (compareResult <= 0) return true;
            else return false;
        }


        public static bool operator >=(Measurement<UnitType> m1, Measurement<UnitType> m2)
        {
            // A null left side gives false even when the right side is also null, unlike <=.
            if (m1 == null) return false;
            if (m2 == null) return true;
            int compareResult = m1.CompareTo(m2);
            if (compareResult < 0) return false;
            else return true;
        }

        public static bool operator ==(Measurement<UnitType> m1, Measurement<UnitType> m2)
        {
            // ReferenceEquals keeps the null checks from calling this operator again; two nulls
            // are equal, and one null is unequal to any measurement.
            if (object.ReferenceEquals(m1, null) || object.ReferenceEquals(m2, null)) return object.ReferenceEquals(m1, m2);

            // Non-null pairs count as equal within the tolerance CompareTo applies, not only when
            // the values are identical.
            int compareResult = m1.CompareTo(m2);
            if (compareResult == 0) return true;
            else return false;
        }

        public static bool operator !=(Measurement<UnitType> m1, Measurement<UnitType> m2)
        {
            return !(m1 == m2);
        }

        public override string ToString()
        {
            // The number is formatted with the current culture, so the decimal separator varies;
            // ToStringWithoutUnit uses the invariant culture instead.
            return m_Value + " " + m_Unit.Abrevation;
        }

        public virtual string ToString<T>() where T : UnitType, new()
        {
            return In<T>() + " " + new T().Abrevation;
        }

        public virtual string ToString<T>(int precision) where T : UnitType, new()
        {
            // Rounds after the conversion, e.g. 100 s as Minute with precision 2 gives 1.67 min.
            return Math.Round(In<T>(), precision) + " " + new T().Abrevation;
        }


        public virtual string ToString(IUnit unit, int numberOfDecimals)
        {
            if (!isCompatible(m_Unit, unit)) throw new Exception(TextResources.ERR_IMPOSSIBLE_CONVERSION);
            // Rounds to numberOfDecimals, which Math.Round requires to be between 0 and 15.
            return Math.Round(In(unit), numberOfDecimals) + " " + unit.Abrevation;
        }


        public string ToStringWithoutUnit(IUnit unit, int numberOfDecimals)
        {
            if (!isCompatible(m_Unit, unit)) throw new Exception(TextResources.ERR_IMPOSSIBLE_CONVERSION);


            // The invariant culture keeps a dot as the decimal separator whatever the current
            // culture is, and no unit abbreviation is appended.
            string toString = Math.Round(In(unit), numberOfDecimals).ToString(CultureInfo.InvariantCulture);

            return toString;
        }


        // StringParse
        // ----------------------------------------------
        public new static Measurement<UnitType> Parse(string stringValue, bool bIsRelative = false,
                                                      CultureInfo culture = null)
        {
            // Only null throws ArgumentNullException; leading and trailing whitespace is removed
            // before matching.
            if (stringValue == null) throw new ArgumentNullException("stringValue", "Illegal stringValue passed to 'Parse' method");

            string trimmedValue = stringValue;
            trimmedValue = trimmedValue.Trim();

            Regex measureRegex = createMeasureRegex(bIsRelative, culture);
            double measureVal;
            // A missing or unreadable number does not fail the parse: the value falls back to 0 as
            // long as a unit is found.
            if (!parseMeasurementValue(trimmedValue, measureRegex, out measureVal, culture)) measureVal = 0;

            IUnit theUnit;
            // Only an unrecognised unit raises FormatException.
            if (!parseMeasurementUnit(trimmedValue, measureRegex, out theUnit, culture))
                throw new FormatException("StringValue '" + trimmedValue + "' does not represent a valid measurement.");

            // The parsed unit builds the measurement, e.g. an Hour unit yields an ASTime; the cast
            // throws InvalidCastException when that unit's measurement type differs from this one.
            return (Measurement<UnitType>) theUnit.CreateMeasurement(measureVal);
        }

        //
        // This convenience method is similar to Parse, except it doesn't break on failure
        //
        public new static bool TryParse(string stringValue, out Measurement<UnitType> measure, bool bIsRelative = false, CultureInfo culture = null)
        {
            IMeasurement newmeasure;
            // Delegates to the non-generic TryParse, restricted by typeof(UnitType); a null result
            // stays null through the cast.
            bool retVal = TryParse(stringValue, typeof(UnitType), out newmeasure, bIsRelative, culture);
            measure = (Measurement<UnitType>) newmeasure;
            return retVal;
        }


        public bool IsZero()
        {
            // Checks the stored value against Precision in the current unit, not in base units:
            // for ASTime, with precision 1e-4, 0.00005 hr counts as zero although it is 0.18 s.
            if (Math.Abs(m_Value) > Precision) return false;
            return true;
        }


        public int CompareTo(object obj)
        {
            // Throws instead of returning an order when obj is not of this measurement type or has
            // a different base unit.
            if (!(obj is Measurement<UnitType>)) throw new Exception(TextResources.ERR_COMPARING_NON_COMPATIBLE_MEASUREMENTS);
            Measurement<UnitType> objAsMeasure = obj as Measurement<UnitType>;

            if (objAsMeasure.BaseUnit != BaseUnit)
                throw new Exception(TextResources.ERR_COMPARING_NON_COMPATIBLE_MEASUREMENTS);

            // With identical unit types the raw values are compared using this Precision.
            // Otherwise both are converted to base values and the larger precision applies, e.g. 1
            // min against 60.00005 s gives 0 with ASTime's 1e-4.
            if (Unit.GetType() == objAsMeasure.Unit.GetType()) return valueCompare(m_Value, objAsMeasure.m_Value, Precision);
            else return valueCompare(toBase(), objAsMeasure.toBase(), Math.Max(Precision, objAsMeasure.Precision));
        }


        protected double toBase()
        {
            // Divides because BaseRatio counts units per base unit: 1.5 hr / (1/3600) = 5400 s,
            // and 2500 ms / 1000 = 2.5 s.
            double retVal = m_Value/m_Unit.BaseRatio;
            return retVal;
        }


        protected int valueCompare(double value1, double value2, double epsilon = 0)
        {
            // Exact equality returns at once; a zero or subnormal epsilon means an exact
            // comparison through double.CompareTo.
            if (value1 == value2) return 0;
            if (Math.Abs(epsilon) <= double.Epsilon) return value1.CompareTo(value2);
            // Makes a negative epsilon positive.
            epsilon = Math.Max(Math.Abs(epsilon), double.Epsilon);

            // A difference above epsilon decides the order by sign; within it the values count as
            // equal. E.g. epsilon 1e-4 makes 1.00005 equal to 1.0 but 1.0002 greater.
            if (Math.Abs(value1 - value2) > epsilon)
            {
                if (value1 > value2) return 1;
                else return -1;
            }
            else
            {
                double smallValue = Math.Min(Math.Abs(value1), Math.Abs(value2));
                double maxValue = Math.Max(Math.Abs(value1), Math.Abs(value2));
                if (Math.Abs(maxValue - smallValue) <= epsilon) return 0;
                else if (value1 > value2) return 1;

                else return -1;
            }
        }

        public override int GetHashCode()
        {
            // XOR of the exact stored value and the unit's runtime type.
            return m_Value.GetHashCode() ^ m_Unit.GetType().GetHashCode();
        }


        public override bool Equals(object obj)
        {
            // An incompatible object gives false here rather than the exception CompareTo would
            // throw.
            if (!IsUnitsCOmpatible(obj)) return false;

            return (CompareTo(obj) == 0);
        }

        private bool IsUnitsCOmpatible(object obj)
        {
            if (!(obj is Measurement<UnitType>)) return false;
            Measurement<UnitType> objAsMeasure = (Measurement<UnitType>) obj;

            // Compatibility needs the same measurement type and the same BaseUnit; the units
            // themselves may differ.
            if (objAsMeasure.BaseUnit != BaseUnit) return false;
            else return true;
        }


        /// <summary>
        /// Epsilon is applied to base values; without one the comparison is exact (047's route manager).
        /// </summary>
        public bool SmallerThan(Measurement<UnitType> other, double epsilon = 0)
        {
            // Compares base values even when both share a unit, so epsilon is in base units: 59.99
            // s against 1 min with epsilon 0.1 is not smaller.
            return (valueCompare(toBase(), other.toBase(), epsilon) == -1);
        }

        public bool BiggerThan(Measurement<UnitType> other, double epsilon = 0)
        {
            // Counterpart of SmallerThan, true only for a result of 1.
            return (valueCompare(toBase(), other.toBase(), epsilon) == 1);
        }


        protected static void ThrowUncompatibleException()
        {
            throw new Exception(TextResources.ERR_IMPOSSIBLE_CONVERSION);
        }

        protected bool isCompatible(IUnit u1, IUnit u2)
        {
            // Units sharing a BaseType always match; otherwise the first unit's IsCompatible
            // decides, so the result can depend on argument order.
            if (u1.BaseType == u2.BaseType) return true;
            else return u1.IsCompatible(u2);
        }
    }
}
