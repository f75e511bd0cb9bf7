namespace SelnoTix.Utility.ASUnits.Currency
{
    /// <summary>
    /// Gives the exchange rate of a currency: how many dollars one unit of it is worth, read from
    /// the unit's BaseRatio.
    /// </summary>
    public class CurrencyConversionRationManager
    {
        static readonly CurrencyConversionRationManager sr_Instance = new CurrencyConversionRationManager();

        CurrencyConversionRationManager()
        {
        }

        public static CurrencyConversionRationManager Instance
        {
            get { return sr_Instance; }
        }

        public double GetRatio(ICurrencyUnit unit)
        {
            return 1.0 / unit.BaseRatio;
        }
    }
}
