/*
 * Supplies the route and aircraft managers for the route editor through one shared factory
 * instance, which App passes to the application at startup.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ManagerFactory;
using ASInterfaces.ManagerInterfaces;

namespace SelnoTix.RouteEditor
{
    public class RouteEditorManagerFactory : MManagerFactory
    {
        /// <summary>
        /// The instance is created on first access, and the same instance is returned afterwards.
        /// </summary>
        public static MManagerFactory Instance
        {
            get
            {
                if (s_Instance == null)
                {
                    s_Instance = new RouteEditorManagerFactory();
                }

                return s_Instance;
            }
        }

        public ASInterfaces.ManagerInterfaces.IMRouteManager CreateRouteManager(IManagersRepository owner)
        {
            // The owner must be a user-specific repository, because any other repository makes
            // this cast throw InvalidCastException. The aircraft manager below has the same rule.
            return MRouteManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }

        public ASInterfaces.ManagerInterfaces.IMAircraftManager CreateAircraftManager(IManagersRepository owner)
        {
            return MAircraftManager.CreateManagerInstance((IUserSpecificManagersRepository)owner);
        }
    }
}
