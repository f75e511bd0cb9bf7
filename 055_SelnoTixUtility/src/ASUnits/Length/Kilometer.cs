/*
 * Defines the kilometer as a serializable ILengthUnit of the SI unit system on the meter base
 * type. It builds ASLength values in kilometers and accepts any length unit or UnitLess.
 */
using System;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Utility.ASUnits.Length
{
    [Serializable()]
    public class Kilometer : ILengthUnit
    {
        #region IUnitStorable Members
        public double BaseRatio
        {
            get
            {
                // Kilometers per meter: 2500 m correspond to 2.5 km.
                return 0.001;
            }
        }

        public string Abrevation
        {
            get
            {
                return "km";
            }
        }

        public Type BaseType
        {
            get
            {
                return typeof(Meter);
            }
        }

        public bool IsSimpleType
        {
            get
            {
                return true;
            }
        }

        public bool IsCompatible(IUnit unit)
        {
            // Compatibility depends only on the kind of unit: a length unit of either system, or
            // UnitLess.
            return (unit is ILengthUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASLength.Create<Kilometer>(measurementValue);
        }

        public IUnitSystem UnitSystem
        {
            get
            {
                return Unit_Systems.SIUnitSystem.Instance;
            }
        }

        public IUnitType UnitType
        {
            get
            {
                return this.UnitSystem.LengthUnitType;
            }
        }
        #endregion
    }
}
