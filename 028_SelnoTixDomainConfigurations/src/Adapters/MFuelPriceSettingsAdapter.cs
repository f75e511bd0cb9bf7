/*
 * Maps the single ShouldUseGlobalFuelPriceForRouteCompare flag in the FuelPrices section of a
 * corporate settings tree to and from an IEFuelPriceSettings entity.
 */
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Domain.Configurations.Mediator.Adapters;
using SelnoTix.Domain.Configurations.Entity;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.Configurations.Adapters
{
    public class MFuelPriceSettingsAdapter : MCorporateSettingsDivisionAdapter
    {
        public MFuelPriceSettingsAdapter(FSettingsTree corporateSettings) : base(corporateSettings)
        {

        }

        internal override string DivisionName
        {
            get
            {
                return "FuelPrices";
            }
        }

        /// <summary>
        /// The flag is read through the inherited GetBooleanValue with the extra arguments true and
        /// "1", whose meaning that helper defines.
        /// </summary>
        public IEFuelPriceSettings GetSettings()
        {
            return new EFuelPriceSettings()
            {
                ShouldUseGlobalFuelPriceForRouteCompare = GetBooleanValue("ShouldUseGlobalFuelPriceForRouteCompare", true, "1")
            };
        }

        /// <summary>
        /// Writes the flag under the same key it is read from, then saves the tree.
        /// </summary>
        public void SaveSettings(IEFuelPriceSettings settings)
        {
            SetValue("ShouldUseGlobalFuelPriceForRouteCompare", settings.ShouldUseGlobalFuelPriceForRouteCompare);

            SaveToFile();
        }
    }
}
