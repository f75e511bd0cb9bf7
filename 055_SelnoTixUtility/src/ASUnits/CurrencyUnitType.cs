/*
 * Single shared currency unit type, created on the first read of Instance. Dollar is listed first,
 * which makes it the default unit, and Euro follows.
 */
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Unit_Systems;

namespace SelnoTix.Utility.ASUnits
{
    public class CurrencyUnitType : UnitTypeBase
    {
        static CurrencyUnitType s_Instance;

        protected CurrencyUnitType()
        {
            // Preferred registration puts Dollar at the head of the list that GetDefaultUnit
            // reads.
            RegisterUnit(new Dollar(), true);
            RegisterUnit(new Euro(), false);
        }

        public static CurrencyUnitType Instance
        {
            get
            {
                if (s_Instance == null) s_Instance = new CurrencyUnitType();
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
