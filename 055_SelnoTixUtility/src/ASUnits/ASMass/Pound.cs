/*
 * Defines the pound as an IMassUnit of the US unit system, converted through the kilogram base
 * type. It builds ASMass values in pounds, and ASMass.Compare reads both masses in this unit.
 */
using System;


namespace SelnoTix.Utility.ASUnits.ASMass
{
    #region LbKlasse
    public class Pound : IMassUnit
    {
        #region IUnitStorable Members
        public double BaseRatio
        {
            get
            {
                // Pounds per kilogram: 10 kg correspond to about 22.05 lbs.
                return 2.20462262184878;
            }
        }

        public string Abrevation
        {
            get
            {
                return "lbs";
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
            return ASMass.Create<Pound>(measurementValue);
        }

        public IUnitSystem UnitSystem
        {
            get
            {
                return Unit_Systems.USUnitSystem.Instance;
            }
        }

        public IUnitType UnitType
        {
            get
            {
                // Resolved through the US unit system, so it is that system's mass type and not
                // the SI one that Gram and Kilogram report.
                return this.UnitSystem.MassUnitType;
            }
        }
        #endregion
    }
    #endregion
}
