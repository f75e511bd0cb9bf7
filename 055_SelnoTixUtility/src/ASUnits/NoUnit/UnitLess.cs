/*
 * Marks a dimensionless value. UnitLess is its own base type with ratio 1 and counts every unit as
 * compatible, and the mass, length, pressure and temperature units here accept it in turn. Its
 * measurements come from ASGenericMeasurement.Create.
 */
using SelnoTix.Utility.ASUnits;
using System;
using SelnoTix.Utility.ASUnits.Temperature;

namespace SelnoTix.Utility.ASUnits.NoUnit
{
    public class UnitLess : IUnit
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
                return "";
            }
        }

        public Type BaseType
        {
            get
            {
                return typeof(UnitLess);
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
            // Returns true for any argument, null included.
            return true;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASGenericMeasurement.Create(measurementValue);
        }

        public IUnitSystem UnitSystem
        {
            get
            {
                // A unitless value has no unit system, so both UnitSystem and UnitType throw
                // NotSupportedException; callers must check for UnitLess before reading either.
                throw new NotSupportedException();
            }
        }

        public IUnitType UnitType
        {
            get
            {
                throw new NotSupportedException();
            }
        }
        #endregion
    }
}
