namespace SelnoTix.Utility.ASUnits.Unit_Systems
{
    /// <summary>
    /// Instance is a settable static. By default it is the hybrid system, which holds the units
    /// that the SI and US systems share: time.
    /// </summary>
    public class HybridUnitSystem : UnitSystemBase
    {
        public static IUnitSystem Instance { get; set; } = new HybridUnitSystem();

        protected HybridUnitSystem()
        {
        }

        public override string Name { get { return "Hybrid"; } }
        public override IUnitType LengthUnitType { get { return null; } }
        public override IUnitType MassUnitType { get { return null; } }
        public override IUnitType PressureUnitType { get { return null; } }
        public override IUnitType TimeUnitType { get { return Time.TimeUnitType.Instance; } }
        public override IUnitType SpeedUnitType { get { return null; } }
    }
}
