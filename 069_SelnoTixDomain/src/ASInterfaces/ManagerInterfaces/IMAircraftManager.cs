/*
 * Hands out aircraft repositories: a default one, one chosen by a reload flag, or one for a
 * location. It also offers Clean.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMAircraftManager : IUserSpecificManager
    {
        IMAircraftRepository GetAircraftRepository();

        IMAircraftRepository GetAircraftRepository(bool reload);

        IMAircraftRepository GetAircraftRepository(ILocation location);

        void Clean();
    }
}
