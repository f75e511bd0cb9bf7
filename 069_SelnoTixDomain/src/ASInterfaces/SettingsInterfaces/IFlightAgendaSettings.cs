/*
 * Holds a settable user name and password pair as plain strings.
 */
namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    public interface IFlightAgendaSettings
    {
        string User { get; set; }
        string Password { get; set; }
    }
}
