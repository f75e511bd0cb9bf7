/*
 * Exposes the application's two manager repositories: a generic one and a user-specific one that
 * serves as the default.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;

namespace SelnoTix.Domain.ASInterfaces.ApplicationInterface
{
    public interface IASApplication
    {
        IGenericManagersRepository GenericManagerRepository { get; }

        IUserSpecificManagersRepository DefaultUserSpecificManagerRepository { get; }
    }
}
