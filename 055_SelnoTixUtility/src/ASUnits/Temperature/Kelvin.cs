/*
 * Defines the kelvin as a serializable ITemperatureUnit of the SI unit system, acting as its own
 * base type with ratio 1. It builds values through ASTemperature.Create<Kelvin> and accepts any
 * temperature unit or UnitLess as compatible.
 */
using System;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Utility.ASUnits.Temperature
{
    [Serializable()]
    public class Kelvin : ITemperatureUnit
    {
        public double BaseRatio
        {
            get
            {
                return 1;
            }
        }

        public Type BaseType
        {
            get
            {
                return typeof(Kelvin);
            }
        }

        public string Abrevation
        {
            get
            {
                return "K";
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
            return (unit is ITemperatureUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASTemperature.Create<Kelvin>(measurementValue);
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
                // Unlike the other units here, the type comes straight from
                // TemperatureUnitType.Instance rather than from the unit system.
                return TemperatureUnitType.Instance;
            }
        }
    }
}
