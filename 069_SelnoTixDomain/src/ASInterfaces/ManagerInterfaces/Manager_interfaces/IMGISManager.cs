/*
 * Declares a manager that returns territory and country GIS repositories for a location. Both
 * calls take a force-update flag that defaults to false.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces;
using ASInterfaces.ManagerInterfaces;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMGISManager : IGenericManager
    {
        IMGISTerritoryRepository GetTerritorialRepository(ILocation location, bool bForceUpdate = false);
        IMGISCountryRepository GetCountryRepository(ILocation location, bool bForceUpdate = false);
    }
}
