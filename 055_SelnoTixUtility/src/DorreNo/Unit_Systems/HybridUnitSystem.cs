namespace SelnoTix.Utility.ASUnits.Unit_Systems
{
    /// <summary>
    /// Instance is a settable static with no default. It stays null until assigned, and units whose
    /// UnitSystem points here depend on that.
    /// </summary>
    public abstract class HybridUnitSystem : UnitSystemBase
    {
        public static IUnitSystem Instance { get; set; }

        protected HybridUnitSystem()
        {
        }
    }
}
