/*
 * Defines the tonne as a further IMassUnit on the kilogram base type. It builds ASMass values in
 * tonnes and accepts any mass unit or UnitLess as compatible.
 */
using System;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Utility.ASUnits.ASMass
{
    #region Tonne
    /// <summary>
    /// BaseRatio is in tonnes per kilogram: 0.001, so 1500 kg equals 1.5 t. This unit reports the
    /// SI unit system.
    /// </summary>
    public class Tonne : IMassUnit
    {
        #region IUnitStorable Members
        public double BaseRatio
        {
            get
            {
                return 0.001;
            }
        }

        public string Abrevation
        {
            get
            {
                return "t";
            }
        }

        public Type BaseType
        {
            get
            {
                return typeof(Kilogram);
            }
        }

        public bool IsSimpleType
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Follows the same rule as the other mass units: any IMassUnit or UnitLess is accepted,
        /// whatever its unit system.
        /// </summary>
        public bool IsCompatible(IUnit unit)
        {
            return (unit is IMassUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            // Create<Tonne>(2) gives a mass of 2 t, which the 0.001 ratio relates to 2000 kg.
            return ASMass.Create<Tonne>(measurementValue);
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
                return this.UnitSystem.MassUnitType;
            }
        }
        #endregion
    }
    #endregion
}
