/*
 * Binds the flight agenda login of the selected account to a settings view. AccountChanged reads
 * the account's configuration, converts its flight agenda section into m_FlightAgendaSettings, and
 * notifies the view for both User and Password. Each setter writes through to that object only
 * when the value differs from the current one, then sets IsChanged. SaveData stores the object for
 * Account.
 */
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ConfigurationUtilities;
using GalaSoft.MvvmLight;

namespace PPS8SettingsManager.ViewModels
{
    public class FlightAgendaViewModel : CorporateAccountViewModel
    {
        private IFlightAgendaSettings m_FlightAgendaSettings;

        internal override void AccountChanged()
        {
            m_FlightAgendaSettings = ConvertFlightAgendaSettings(ConfigurationHelper.GetConfiguration(Account).FlightAgenda);
            RaisePropertyChanged(() => User);
            RaisePropertyChanged(() => Password);
        }

        private IFlightAgendaSettings ConvertFlightAgendaSettings(FlightAgendaSettings flightAgendaSettings)
        {
            return FlightAgendaSettingsConverter.ConvertSettings(flightAgendaSettings);
        }

        internal override void SaveData()
        {
            ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CorporateSettings.SaveFlightAgendaSettings(Account, m_FlightAgendaSettings);
        }

        public override string DivisionName { get { return "Flight Agenda"; } }

        public string User
        {
            get { return m_FlightAgendaSettings?.User; }
            set
            {
                // Compares against the getter, so a repeated value causes no write, no IsChanged
                // and no notification. The write below assumes AccountChanged has already loaded
                // the settings.
                if (value != User)
                {
                    m_FlightAgendaSettings.User = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => User);
                }
            }
        }

        public string Password
        {
            get { return m_FlightAgendaSettings?.Password; }
            set
            {
                if (value != Password)
                {
                    m_FlightAgendaSettings.Password = value;
                    IsChanged = true;
                    RaisePropertyChanged(() => Password);
                }
            }
        }
    }
}
