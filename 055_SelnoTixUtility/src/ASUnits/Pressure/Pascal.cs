/*
 * Defines the pascal, the base pressure unit. Its BaseRatio is 1 and its BaseType is itself,
 * matching ASPressure.BaseUnit. It belongs to the SI unit system, and its abbreviation is the one
 * ASPressure registers.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Pressure
{
    [Serializable()]
    public class Pascal : IPressureUnit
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
                return typeof(Pascal);
            }
        }

        public string Abrevation
        {
            get
            {
                return "Pa";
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
            return (unit is IPressureUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            // Create<Pascal>(101325) expresses in the base unit the same pressure that
            // StandardPressure holds as 1013.25 hPa.
            return ASPressure.Create<Pascal>(measurementValue);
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
