/*
 * Hour unit of time, at 1/3600 hour per second, so 7200 s × 1/3600 = 2 hr. It is compatible with
 * every time unit and with the unit-less unit, and it creates ASTime values held in hours.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Time
{
    public class Hour : ITimeUnit
    {
        public double BaseRatio
        {
            get { return 1.0/(60*60); }
        }


        public string Abrevation
        {
            get { return "hr"; }
        }


        public Type BaseType
        {
            get { return typeof(Second); }
        }


        public bool IsSimpleType
        {
            get { return true; }
        }


        public bool IsCompatible(IUnit unit)
        {
            return (unit is ITimeUnit) || (unit is NoUnit.UnitLess);
        }


        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASTime.Create<Hour>(measurementValue);
        }

        /// <summary>
        /// Returns HybridUnitSystem.Instance, which holds the time unit type.
        /// </summary>
        public IUnitSystem UnitSystem
        {
            get { return SelnoTix.Utility.ASUnits.Unit_Systems.HybridUnitSystem.Instance; }
        }

        public IUnitType UnitType
        {
            // Resolved through whatever HybridUnitSystem.Instance holds at the time, since that
            // static is settable.
            get { return UnitSystem.TimeUnitType; }
        }
    }
}
