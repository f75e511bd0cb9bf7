/*
 * Extends the basic manager registry with per-user repositories, application-wide settings, the
 * user license manager and a default user repository.
 */
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;


namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository
{
    public interface IGenericManagersRepository : IManagersRepository
    {
        /// <summary>
        /// Returns the repository that exposes the managers of the given user.
        /// </summary>
        IUserSpecificManagersRepository UserInstance(IUser user);
        IDomainSettings ApplicationSettings { get; }
        IMUserLicenseManager GetUserLicenseManager();
        IManagersRepository GetDefaultUserManagerRepository();
    }

}
