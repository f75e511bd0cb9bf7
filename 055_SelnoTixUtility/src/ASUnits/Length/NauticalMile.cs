/*
 * Describes the nautical mile as a length unit measured against the metre. This lets it convert to
 * and from any unit whose BaseType is also Meter.
 */
using System;

namespace SelnoTix.Utility.ASUnits.Length
{
    /// <summary>
    /// BaseRatio is in nautical miles per metre: 1 NM is 1852 m, so 250 NM is 463000 m.
    /// </summary>
    [Serializable()]
    public class NauticalMile : ILengthUnit
    {
        public double BaseRatio
        {
            get
            {
                return 1.0 / 1852.0;
            }
        }

        public string Abrevation
        {
            get
            {
                return "NM";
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
            // Accepts any length unit or UnitLess. Measurement checks for a shared base type
            // first, so this rule only decides for units with other base types.
            return (unit is ILengthUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASLength.Create<NauticalMile>(measurementValue);
        }

        public IUnitSystem UnitSystem
        {
            get
            {
                // Reports the SI system even though the US length type also offers nautical miles;
                // UnitType is looked up through this system.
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
    }
}
