/*
 * SI unit system, built once on the first read of Instance. Its constructor captures the length,
 * mass and time unit types, the time one being the same TimeUnitType instance the hybrid system
 * returns. It leaves pressure and speed null, so callers must handle a null unit type for those.
 */
using SelnoTix.Utility.ASUnits.Mass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Utility.ASUnits.Unit_Systems
{
    public class SIUnitSystem : UnitSystemBase
    {
        static SIUnitSystem s_Instance;

        readonly string      r_Name;
        readonly IUnitType   r_LengthUnit;
        readonly IUnitType   r_MassUnit;
        readonly IUnitType   r_PressureUnit;
        readonly IUnitType   r_TimeUnit;
        readonly IUnitType r_SpeedUnit;


        protected SIUnitSystem()
        {
            r_Name = "SI";
            // The singleton unit types are read here, so they are created when the SI system is
            // first created.
            r_LengthUnit = LengthSIUnitType.Instance;
            r_MassUnit = MassSIUnitType.Instance;
            r_TimeUnit = Time.TimeUnitType.Instance;

            r_PressureUnit = null;

            r_SpeedUnit = null;
        }

        public static SIUnitSystem Instance
        {
            get
            {
                if (s_Instance == null) s_Instance = new SIUnitSystem();
                return s_Instance;
            }
        }


        public override string Name { get { return r_Name; } }

        public override IUnitType LengthUnitType { get { return r_LengthUnit; } }
        public override IUnitType MassUnitType { get { return r_MassUnit; } }
        public override IUnitType PressureUnitType { get { return r_PressureUnit; } }
        public override IUnitType TimeUnitType { get { return r_TimeUnit; } }
        public override IUnitType SpeedUnitType { get { return r_SpeedUnit; } }
    }
}
