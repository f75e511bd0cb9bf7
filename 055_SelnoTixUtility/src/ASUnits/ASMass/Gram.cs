/*
 * Defines the gram as an IMassUnit of the SI unit system, tied to the kilogram base type.
 * CreateMeasurement wraps a number into an ASMass in grams, and IsCompatible accepts any mass unit
 * or UnitLess.
 */
using System;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Utility.ASUnits.ASMass
{
    #region GrammKlasse

    public class Gram : IMassUnit
    {
        #region IUnitStorable Members
        public double BaseRatio
        {
            get
            {
                // Grams per kilogram: 1000 g make 1 kg, so 2500 g correspond to 2.5 kg.
                return 1000;
            }
        }

        public string Abrevation
        {
            get
            {
                return "g";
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

        public bool IsCompatible(IUnit unit)
        {
            return (unit is IMassUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASMass.Create<Gram>(measurementValue);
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
                // Taken from the SI unit system, so it is the same mass type that Kilogram and
                // Tonne report.
                return this.UnitSystem.MassUnitType;
            }
        }
        #endregion
    }
    #endregion
}
