/*
 * Binds one fuel price option of the selected account to a settings view: whether route comparison
 * uses the global fuel price. AccountChanged loads and converts the account's fuel price
 * configuration and notifies the view, and SaveData writes m_Settings back for Account.
 */
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ConfigurationUtilities;
using GalaSoft.MvvmLight;

namespace PPS8SettingsManager.ViewModels
{
    public class FuelPriceViewModel : CorporateAccountViewModel
    {
        private IEFuelPriceSettings m_Settings;
        public bool ShouldUseGlobalFuelPriceForRouteCompare
        {
            // With no settings loaded, the view shows true and the setter below ignores edits, so
            // nothing is flagged for saving.
            get { return m_Settings == null ? true : m_Settings.ShouldUseGlobalFuelPriceForRouteCompare; }
            set
            {
                if (m_Settings == null)
                {
                    return;
                }
                // Only a real change sets IsChanged; setting the current value again does nothing.
                if (m_Settings.ShouldUseGlobalFuelPriceForRouteCompare != value)
                {
                    m_Settings.ShouldUseGlobalFuelPriceForRouteCompare = value;
                    IsChanged = true;
                }
            }
        }

        internal override void AccountChanged()
        {
            m_Settings = ConvertFuelPriceSettings(ConfigurationHelper.GetConfiguration(Account).FuelPrices);
            RaisePropertyChanged(() => ShouldUseGlobalFuelPriceForRouteCompare);
        }

        private IEFuelPriceSettings ConvertFuelPriceSettings(FuelPriceSettings fuelPriceSettings)
        {
            return FuelPriceSettingsConverter.ConvertSettings(fuelPriceSettings);
        }

        internal override void SaveData()
        {
            ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CorporateSettings.SaveFuelPriceSettings(Account, m_Settings);
        }

        public override string DivisionName { get { return "Fuel price settings"; } }
    }
}
