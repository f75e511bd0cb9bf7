/*
 * Shared list of the time units, created on the first read of Instance. Minute is registered as
 * preferred, so GetDefaultUnit returns it even though ASTime's base unit is Second.
 */
using SelnoTix.Utility.ASUnits.Unit_Systems;

namespace SelnoTix.Utility.ASUnits.Time
{
    public class TimeUnitType : UnitTypeBase
    {
        static TimeUnitType s_Instance;

        protected TimeUnitType()
        {
            RegisterUnit(new Minute(), true);
            // The remaining units follow in this order; registering any of them twice throws
            // InvalidOperationException.
            RegisterUnit(new Hour());
            RegisterUnit(new Second());
            RegisterUnit(new Millisecond());
        }

        public static TimeUnitType Instance
        {
            get
            {
                if (s_Instance == null) s_Instance = new TimeUnitType();
                return s_Instance;
            }
        }

        public override bool IsSimpleType
        {
            get { return true; }
        }

        public override IUnitSystem UnitSystem
        {
            get { return HybridUnitSystem.Instance; }
        }
    }
}
