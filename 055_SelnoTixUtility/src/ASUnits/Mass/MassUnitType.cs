/*
 * Provides the mass unit registries for the SI and US systems as lazily built singletons on a
 * shared abstract base. Each subclass constructor fills the base's ordered unit list. Each
 * UnitSystem getter points back to the system singleton, which reads this Instance when it is
 * built.
 */
namespace SelnoTix.Utility.ASUnits.Mass
{
    using ASMass;


    /// <summary>
    /// The SI subclass keeps its instance in this slot; the US subclass keeps its own.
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

        /// <summary>
        /// Only MassSIUnitType reads and writes this slot. If MassUSUnitType used it too, whichever
        /// Instance ran first would fill it, and the other class's Instance would return the wrong
        /// subclass.
        /// </summary>
        protected static MassUnitType instance { get { return s_Instance; } set { s_Instance = value; } }
    }


    public class MassSIUnitType : MassUnitType
    {
        protected MassSIUnitType()
        {
            // Kilogram is preferred, so it goes to the front and GetDefaultUnit returns it.
            // Registering the same unit type twice would throw.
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
        static MassUnitType s_USInstance;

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
                if (s_USInstance == null) s_USInstance = new MassUSUnitType();
                return s_USInstance;
            }
        }

        public override IUnitSystem UnitSystem
        {
            get { return Unit_Systems.USUnitSystem.Instance; }
        }
    }
}
