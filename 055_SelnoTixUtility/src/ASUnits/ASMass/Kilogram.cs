/*
 * Defines the kilogram, the base unit of mass. Its BaseRatio is 1 and its BaseType is itself,
 * matching ASMass.BaseUnit. It belongs to the SI unit system and builds ASMass values in
 * kilograms.
 */
using System;

namespace SelnoTix.Utility.ASUnits.ASMass
{
    #region KilogrammKlasse
    public class Kilogram : IMassUnit
    {
        #region IUnitStorable Members

        public double BaseRatio
        {
            get
            {
                return 1;
            }
        }

        public string Abrevation
        {
            get
            {
                return "kg";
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
        /// Any mass unit or UnitLess counts as compatible, so a kilogram mass can be paired with
        /// grams, pounds or tonnes.
        /// </summary>
        public bool IsCompatible(IUnit unit)
        {
            return (unit is IMassUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASMass.Create<Kilogram>(measurementValue);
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
