/*
 * Millisecond unit of time, with a BaseRatio of 1000 per second: 2.5 s × 1000 = 2500 ms, and 2500
 * / 1000 = 2.5 s back. CreateMeasurement wraps a value in an ASTime kept in milliseconds.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Time
{
    public class Millisecond : ITimeUnit
    {
        public double BaseRatio
        {
            get { return 1000; }
        }


        public string Abrevation
        {
            get { return "ms"; }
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
            // Accepts any time unit or the unit-less unit; units of other kinds are refused.
            return (unit is ITimeUnit) || (unit is NoUnit.UnitLess);
        }


        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASTime.Create<Millisecond>(measurementValue);
        }

        /// <summary>
        /// UnitType reads through HybridUnitSystem.Instance.
        /// </summary>
        public IUnitSystem UnitSystem
        {
            get { return SelnoTix.Utility.ASUnits.Unit_Systems.HybridUnitSystem.Instance; }
        }

        public IUnitType UnitType
        {
            get { return UnitSystem.TimeUnitType; }
        }
    }
}
