/*
 * Defines the meter, the base length unit. Its BaseRatio is 1 and its BaseType is itself, matching
 * ASLength.BaseUnit. It belongs to the SI system and builds ASLength values in meters, the unit
 * ASMetricFlightLevel uses for its altitudes.
 */
using System;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Utility.ASUnits.Length
{
    [Serializable()]
    public class Meter : ILengthUnit
    {
        #region IUnitStorable Members
        public double BaseRatio
        {
            get
            {
                // A ratio of 1 means a value in meters equals its base value, with no scaling.
                return 1;
            }
        }

        public Type BaseType
        {
            get
            {
                return typeof(Meter);
            }
        }

        public string Abrevation
        {
            get
            {
                return "m";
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
            return ASLength.Create<Meter>(measurementValue);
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
