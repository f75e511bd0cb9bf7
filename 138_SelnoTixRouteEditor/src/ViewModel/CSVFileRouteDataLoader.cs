/*
 * Loads the company's stored routes through the user's route manager. The constructor fetches that
 * manager once for the given user. LoadRoutes asks the company route repository for all routes,
 * passing the current UTC time, and returns its Routes.
 */
using System.Collections.Generic;
using SelnoTix.RouteEditor.ViewModel.Interfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.StoredRoutesFoundation;

namespace SelnoTix.RouteEditor.ViewModel
{
    internal class CSVFileRouteDataLoader : IRouteDataLoader
    {
        private readonly IUser _user;
        private readonly MRouteManager _routeManager;

        public CSVFileRouteDataLoader(IUser user )
        {
            _user = user;
            // The as cast leaves this field null when the user's RouteManager is not an
            // MRouteManager.
            _routeManager = ASConfiguration.EApplication.UserInstance(_user).RouteManager as MRouteManager;
        }

        public IEnumerable<clsStoredRoute> LoadRoutes()
        {
            return _routeManager.GetCompanyRouteRepository(_user)
                                .GetAllRoutes(System.DateTime.UtcNow).Routes;
        }       
    }
}
