/*
 * Defines feet as a serializable ILengthUnit of the US unit system, converted through the meter
 * base. ASFeetFlightLevel builds its altitudes in this unit.
 */
using System;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Utility.ASUnits.Length
{
    [Serializable()]
    public class Feet : ILengthUnit
    {
        #region IUnitStorable Members
        public double BaseRatio
        {
            get
            {
                // Feet per meter: 100 m correspond to about 328.08 ft.
                return 3.28083989501312;
            }
        }

        public string Abrevation
        {
            get
            {
                return "ft";
            }
        }

        public Type BaseType
        {
            get
            {
                return typeof(Meter);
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
            return ASLength.Create<Feet>(measurementValue);
        }

        public IUnitSystem UnitSystem
        {

            get
            {
                // The US system is returned, so UnitType below is the US length type and not the
                // SI one that Meter reports.
                return Unit_Systems.USUnitSystem.Instance;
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
