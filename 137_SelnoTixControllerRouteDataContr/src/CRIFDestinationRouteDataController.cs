/*
 * Route data controller for a RIF destination that inherits all airport, runway, level and route
 * behaviour from CDestinationRouteDataController and changes only two things: the default
 * procedure tab index, fixed at 1, and the label shown for where the routes go, which uses the RIF
 * alternate resource string.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.NavigationDatabase.Entity;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Controller.RouteDataController
{
    public class CRIFDestinationRouteDataController : CDestinationRouteDataController
    {
        #region contructors
        /// <summary>
        /// Passes all arguments straight to the destination controller's constructor.
        /// </summary>
        public CRIFDestinationRouteDataController(IUser user, CFlightDataController flightDataController, FeaturesSettings settings) : base(user, flightDataController, settings)
        {

        }
        #endregion contructors

        public override int GetDefaultProcedureTabIndex()
        {
            return 1;
        }

        public override string WhereDoTheRoutesGoTo
        {
            get
            {
                return SelnoTix.Domain.ASFlight.Ressources.Strings.Flight_RIFAlternate_FriendlyName;
            }
        }
    }
}
