/*
 * Single shared unit type for temperature in the SI unit system, with Kelvin as its only
 * registered unit.
 */
using SelnoTix.Utility.ASUnits.Unit_Systems;

namespace SelnoTix.Utility.ASUnits.Temperature
{
    public class TemperatureUnitType : UnitTypeBase
    {
        static TemperatureUnitType s_Instance;

        protected TemperatureUnitType()
        {
            // Kelvin is registered in the constructor, so it is present as soon as Instance is
            // first read.
            RegisterUnit(new Kelvin(), true);
        }

        public static TemperatureUnitType Instance
        {
            get
            {
                // Created on the first read and reused after that.
                if (s_Instance == null) s_Instance = new TemperatureUnitType();
                return s_Instance;
            }
        }

        public override bool IsSimpleType
        {
            get { return true; }
        }

        public override IUnitSystem UnitSystem
        {
            get { return SIUnitSystem.Instance; }
        }
    }
}
