/*
 * Defines the hectopascal as a serializable IPressureUnit of the SI unit system, converted through
 * the pascal base; ASPressure.StandardPressure is expressed in it.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Pressure
{
    [Serializable()]
    public class HectoPascal : IPressureUnit
    {
        public double BaseRatio
        {
            get
            {
                // Hectopascals per pascal: 101325 Pa correspond to 1013.25 hPa.
                return 0.01;
            }
        }

        public Type BaseType
        {
            get
            {
                return typeof(Pascal);
            }
        }

        public string Abrevation
        {
            get
            {
                return "hPa";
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
            // Any pressure unit or UnitLess is compatible, including InchMercury from the US
            // system.
            return (unit is IPressureUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASPressure.Create<HectoPascal>(measurementValue);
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
                return this.UnitSystem.PressureUnitType;
            }
        }
    }
}
