using System;

namespace SelnoTix.Utility.ASUnits.Currency
{
    /// <summary>
    /// Base unit for money, so its BaseRatio is 1. Other currencies state their ratio relative to it.
    /// </summary>
    [Serializable()]
    public class Dollar : ICurrencyUnit
    {
        public double BaseRatio
        {
            get
            {
                return 1;
            }
        }

        public string Abrevation
        {
            get
            {
                return "USD";
            }
        }

        public Type BaseType
        {
            get
            {
                return typeof(Dollar);
            }
        }

        public bool IsSimpleType
        {
            get
            {
                return true;
            }
        }

        public bool IsCompatible(IUnit unit)
        {
            return (unit is ICurrencyUnit) || unit is SelnoTix.Utility.ASUnits.NoUnit.UnitLess;
        }

        public IMeasurement CreateMeasurement(double measurementValue)
        {
            return ASMoney.Create<Dollar>(measurementValue);
        }

        public IUnitSystem UnitSystem
        {
            get
            {
                return SelnoTix.Utility.ASUnits.Unit_Systems.HybridUnitSystem.Instance;
            }
        }

        /// <summary>
        /// Unit systems hold no currency type, so the currency unit type is returned directly.
        /// </summary>
        public IUnitType UnitType
        {
            get
            {
                return CurrencyUnitType.Instance;
            }
        }
    }
}
