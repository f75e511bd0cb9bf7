/*
 * Declares one method that derives a user's IUserSettings from EDomainSettings.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.Configurations
{
    public interface IUserSettingsResolver
    {
        IUserSettings ResolveUserSettings(EDomainSettings domainSettings, IUser user);                      
    }
}
