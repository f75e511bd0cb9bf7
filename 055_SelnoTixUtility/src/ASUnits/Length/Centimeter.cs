/*
 * Defines the centimeter as a serializable ILengthUnit of the SI unit system on the meter base
 * type. It builds ASLength values in centimeters and accepts any length unit or UnitLess as
 * compatible.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Length
{
    [Serializable()]
    public class Centimeter : ILengthUnit
    {
        #region IUnitStorable Members
        public double BaseRatio
        {
            get
            {
                // Centimeters per meter: 1.5 m correspond to 150 cm.
                return 100;
            }
        }

        public string Abrevation
        {
            get
            {
                return "cm";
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
            return (unit is ILengthUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASLength.Create<Centimeter>(measurementValue);
        }

        public IUnitSystem UnitSystem
        {
            get
            {
                return SelnoTix.Utility.ASUnits.Unit_Systems.SIUnitSystem.Instance;
            }
        }

        public IUnitType UnitType
        {
            get
            {
                // Taken from the SI system, so it is the same length type that Meter and Kilometer
                // report.
                return this.UnitSystem.LengthUnitType;
            }
        }
        #endregion        
    }
}
