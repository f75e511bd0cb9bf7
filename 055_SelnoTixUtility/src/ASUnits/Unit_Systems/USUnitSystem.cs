/*
 * Builds the US unit system once, on first Instance access. It captures the US length and mass
 * unit-type singletons into readonly fields, and the getters return those fields unchanged.
 */
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Utility.ASUnits.Unit_Systems
{
    /// <summary>
    /// Singleton for the US system. Only length and mass are populated, and the other quantity getters return
    /// null.
    /// </summary>
    public class USUnitSystem : UnitSystemBase
    {
        static USUnitSystem s_Instance;

        readonly string s_Name;

        readonly IUnitType s_LengthUnit;
        readonly IUnitType s_MassUnit;
        readonly IUnitType s_PressureUnit;
        readonly IUnitType s_TimeUnit;
        readonly IUnitType s_SpeedUnit;


        protected USUnitSystem()
        {
            s_Name = "US";
            s_LengthUnit = LengthUSUnitType.Instance;
            // Reading MassUSUnitType.Instance here only builds that type's unit list. Its
            // UnitSystem getter is not called, so building this system does not re-enter Instance
            // while s_Instance is still null.
            s_MassUnit = Mass.MassUSUnitType.Instance;
            s_PressureUnit = null;
            // Time units read their unit type through HybridUnitSystem rather than this system, so
            // this null does not affect them. Only code that asks the US system for time gets
            // null.
            s_TimeUnit = null;
            s_SpeedUnit = null;
        }

        public static USUnitSystem Instance
        {
            get
            {
                if (s_Instance == null) s_Instance = new USUnitSystem();
                return s_Instance;
            }
        }


        public override string Name { get { return s_Name; } }

        public override IUnitType LengthUnitType { get { return s_LengthUnit; } }
        public override IUnitType MassUnitType { get { return s_MassUnit; } }
        public override IUnitType PressureUnitType { get { return s_PressureUnit; } }
        public override IUnitType TimeUnitType { get { return s_TimeUnit; } }
        public override IUnitType SpeedUnitType { get { return s_SpeedUnit; } }
    }
}
