using System;

namespace SelnoTix.Utility.ASUnits.Currency
{
    /// <summary>
    /// BaseRatio is in euros per dollar. It is 1, the euro rate that the currency settings start with.
    /// </summary>
    [Serializable()]
    public class Euro : ICurrencyUnit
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
                return "EUR";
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
            return ASMoney.Create<Euro>(measurementValue);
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
