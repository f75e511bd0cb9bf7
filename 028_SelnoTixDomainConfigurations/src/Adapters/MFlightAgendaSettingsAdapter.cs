/*
 * Maps the User and Password values in the FlightAgenda section of a corporate settings tree to
 * and from an IFlightAgendaSettings entity.
 */
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Domain.Configurations.Mediator.Adapters;
using SelnoTix.Domain.Configurations.Entity;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;

namespace SelnoTix.Domain.Configurations.Adapters
{
    public class MFlightAgendaSettingsAdapter : MCorporateSettingsDivisionAdapter
    {
        public MFlightAgendaSettingsAdapter(FSettingsTree corporateSettings) : base(corporateSettings)
        {

        }

        internal override string DivisionName
        {
            get
            {
                return "FlightAgenda";
            }
        }

        /// <summary>
        /// Both values are read with an empty string as the fallback given to GetStringValue.
        /// </summary>
        public IFlightAgendaSettings GetSettings()
        {
            return new EFlightAgendaSettings()
                                              {
                                                  User = GetStringValue("User", ""),
                                                  Password = GetStringValue("Password", "")
                                              };
        }

        /// <summary>
        /// Both values are set before the single SaveToFile call, so they go out in one save, under
        /// the same keys GetSettings reads.
        /// </summary>
        public void SaveSettings(IFlightAgendaSettings settings)
        {
            SetValue("User", settings.User);
            SetValue("Password", settings.Password);

            SaveToFile();
        }
    }
}
