/*
 * Converts the model fuel price settings into the settings interface. It returns null for null
 * input and copies only the Bool variant of ShouldUseGlobalFuelPriceForRouteCompare.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Business.Configuration.Model;

namespace ConfigurationUtilities
{
    public class FuelPriceSettingsConverter
    {
        public static IEFuelPriceSettings ConvertSettings(FuelPriceSettings fuelPriceSettings)
        {
            if (fuelPriceSettings == null)
            {
                return null;
            }
            return new EFuelPriceSettings
            {
                ShouldUseGlobalFuelPriceForRouteCompare = fuelPriceSettings.ShouldUseGlobalFuelPriceForRouteCompareBool
            };
        }
    }
}
