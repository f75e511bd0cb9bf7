/*
 * Reads and writes the euro rate kept in the Currencies section of a corporate settings tree.
 * GetSettings fills an entity, using a money value as the default, and SaveSettings writes the
 * rate back and saves.
 */
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Domain.Configurations.Mediator.Adapters;
using SelnoTix.Domain.Configurations.Entity;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.Configurations.Adapters
{
    public class MCurrencySettingsAdapter : MCorporateSettingsDivisionAdapter
    {
        public MCurrencySettingsAdapter(FSettingsTree corporateSettings) : base(corporateSettings)
        {

        }

        internal override string DivisionName
        {
            get
            {
                return "Currencies";
            }
        }

        /// <summary>
        /// The default passed to GetMoneyValue is a dollar amount taken from the conversion
        /// manager's current ratio for the euro, worked out anew on each call.
        /// </summary>
        public IECurrencySettings GetSettings()
        {
            return new ECurrencySettings()
            {
                EuroRate = GetMoneyValue("EuroRate",
                                         ASMoney.Create(new Dollar(),
                                                        CurrencyConversionRationManager.Instance.GetRatio(new Euro())))
            };
        }

        /// <summary>
        /// Written under the same EuroRate key that GetSettings reads, then saved.
        /// </summary>
        public void SaveSettings(IECurrencySettings settings)
        {
            SetMoneyValue("EuroRate", settings.EuroRate);

            SaveToFile();
        }
    }
}
