/*
 * Converts the model currency settings into the settings interface. Null input passes through as
 * null, and EuroRateDouble is wrapped as an ASMoney amount created with a Dollar unit.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Business.Configuration.Model;

namespace ConfigurationUtilities
{
    public class CurrencySettingsConverter
    {
        public static IECurrencySettings ConvertSettings(CurrencySettings currencySettings)
        {
            if (currencySettings == null)
            {
                return null;
            }
            return new ECurrencySettings
            {
                EuroRate = ASMoney.Create(new Dollar(), currencySettings.EuroRateDouble)
            };
        }
    }
}
