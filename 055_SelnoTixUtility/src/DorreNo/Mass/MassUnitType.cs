namespace SelnoTix.Utility.ASUnits.Mass
{
    using ASMass;


    /// <summary>
    /// SI and US subclasses share one static instance slot. Whichever Instance is read first is
    /// returned by both afterwards.
    /// </summary>
    public abstract class MassUnitType : UnitTypeBase
    {
        private static MassUnitType s_Instance;

        protected MassUnitType()
        {
        }

        public override bool IsSimpleType
        {
            get { return true; }
        }

        protected static MassUnitType instance { get { return s_Instance; } set { s_Instance = value; } }
    }


    public class MassSIUnitType : MassUnitType
    {
        protected MassSIUnitType()
        {
            RegisterUnit(new Kilogram(), true);
            RegisterUnit(new Gram(), false);
        }

        public static MassUnitType Instance
        {
            get
            {
                if (instance == null) instance = new MassSIUnitType();
                return instance;
            }
        }

        public override IUnitSystem UnitSystem
        {
            get { return Unit_Systems.SIUnitSystem.Instance; }
        }
    }


    public class MassUSUnitType : MassUnitType
    {
        protected MassUSUnitType()
        {
            // Nothing is preferred here, so Pound, the first added, is the default.
            RegisterUnit(new Pound(), false);
            RegisterUnit(new Tonne(), false);
        }

        public static MassUnitType Instance
        {
            get
            {
                if (instance == null) instance = new MassUSUnitType();
                return instance;
            }
        }

        public override IUnitSystem UnitSystem
        {
            get { return Unit_Systems.USUnitSystem.Instance; }
        }
    }
}
