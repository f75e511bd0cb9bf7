/*
 * Minute unit of time; a BaseRatio of 1/60 turns 90 s into 1.5 min, and 1.5 min back into 1.5 /
 * (1/60) = 90 s. Its measurements are ASTime values in minutes, and it is TimeUnitType's default
 * unit.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Time
{
    public class Minute : ITimeUnit
    {
        public double BaseRatio
        {
            get { return 1.0/60; }
        }


        public string Abrevation
        {
            get { return "min"; }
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
            // The value is taken as minutes, not converted to seconds.
            return ASTime.Create<Minute>(measurementValue);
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
