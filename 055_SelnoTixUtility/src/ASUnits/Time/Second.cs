/*
 * Second unit, the base of the time units here: its BaseType is itself, and its BaseRatio of 1
 * leaves values unchanged when converted to base. It creates ASTime values in seconds and treats
 * time and unit-less units as compatible.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Time
{
    public class Second : ITimeUnit
    {
        public double BaseRatio
        {
            // The other time units' ratios are relative to this one, so any other value would
            // scale every time conversion.
            get { return 1; }
        }


        public string Abrevation
        {
            get { return "s"; }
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
            return ASTime.Create<Second>(measurementValue);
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
