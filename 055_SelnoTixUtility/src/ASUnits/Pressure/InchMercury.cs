/*
 * Defines inches of mercury as a serializable IPressureUnit of the US unit system, converted
 * through the pascal base type. Its ratio is kept in a static readonly field, and it builds
 * ASPressure values in this unit.
 */
using System;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Utility.ASUnits.Pressure
{
    [Serializable()]
    public class InchMercury : IPressureUnit
    {
        /// <summary>
        /// Inches of mercury per pascal: 101325 Pa correspond to about 29.92 inHg.
        /// </summary>
        static readonly double sr_BaseRatio = 0.0002952998016471232;

        public InchMercury()
        {
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASPressure.Create<InchMercury>(measurementValue);
        }

        #region IUnitStorable Members
        public double BaseRatio
        {
            get
            {
                return InchMercury.sr_BaseRatio;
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
                return "inHg";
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

        public IUnitSystem UnitSystem
        {
            get
            {
                return SelnoTix.Utility.ASUnits.Unit_Systems.USUnitSystem.Instance;
            }
        }

        public IUnitType UnitType
        {
            get
            {
                // Resolved through the US system, so this is that system's pressure type and not
                // the SI one that Pascal and HectoPascal report.
                return this.UnitSystem.PressureUnitType;
            }
        }
        #endregion
    }
}
