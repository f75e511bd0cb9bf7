/*
 * Declares a manager that hands out domain-wide settings and the settings of one given user.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;

namespace ASInterfaces.ManagerInterfaces
{   
    public interface ISettingsManager : IGenericManager
    {
        IDomainSettings GetDomainSettings();
        IUserSettings GetUserSettings(IUser user);
    }
}
