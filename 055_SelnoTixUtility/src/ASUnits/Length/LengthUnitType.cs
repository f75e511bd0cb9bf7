using SelnoTix.Utility.ASUnits.Unit_Systems;

namespace SelnoTix.Utility.ASUnits.Length
{
    /// <summary>
    /// Length units of the SI system; the metre is the default. Nautical miles are offered in both
    /// systems.
    /// </summary>
    public class LengthSIUnitType : UnitTypeBase
    {
        static LengthSIUnitType s_Instance;

        protected LengthSIUnitType()
        {
            RegisterUnit(new Meter(), true);
            RegisterUnit(new Kilometer());
            RegisterUnit(new Centimeter());
            RegisterUnit(new NauticalMile());
        }

        public static LengthSIUnitType Instance
        {
            get
            {
                if (s_Instance == null) s_Instance = new LengthSIUnitType();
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


    /// <summary>
    /// Length units of the US system; the foot is the default.
    /// </summary>
    public class LengthUSUnitType : UnitTypeBase
    {
        static LengthUSUnitType s_Instance;

        protected LengthUSUnitType()
        {
            RegisterUnit(new Feet(), true);
            RegisterUnit(new NauticalMile());
        }

        public static LengthUSUnitType Instance
        {
            get
            {
                if (s_Instance == null) s_Instance = new LengthUSUnitType();
                return s_Instance;
            }
        }

        public override bool IsSimpleType
        {
            get { return true; }
        }

        public override IUnitSystem UnitSystem
        {
            get { return USUnitSystem.Instance; }
        }
    }
}
