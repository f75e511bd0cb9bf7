/*
 * Converts the model flight agenda settings into the settings interface by copying User and
 * Password into a new EFlightAgendaSettings. Null input returns null, so callers must handle a
 * missing section.
 */
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations.Entity.Settings;

namespace ConfigurationUtilities
{
    public class FlightAgendaSettingsConverter
    {
        public static IFlightAgendaSettings ConvertSettings(FlightAgendaSettings flightAgendaSettings)
        {
            if (flightAgendaSettings == null)
            {
                return null;
            }
            return new EFlightAgendaSettings
            {
                User = flightAgendaSettings.User,
                Password = flightAgendaSettings.Password
            };
        }
    }
}
