/*
 * Fetches routes for one departure/destination pair on a background worker. The DoWork handler
 * unpacks GenerateRouteArgs, calls GenerateRoutes, and stores either the resulting collection or
 * the caught exception in e.Result. GenerateRoutes returns an empty collection for pairs that are
 * too close together. Otherwise it asks the inherited route manager for at most the configured
 * number of CFMU routes, converts them against the two airports, and tags each converted route
 * with the CFMU route source.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using ASInterfaces.UserInterfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using System;
using System.Collections.ObjectModel;
using System.Linq;

namespace SelnoTix.Controller.RouteDataController
{
    public class CFMURouteFetcher : RouteFactory
    {
        private readonly ASLog m_log = ASLogManager.Instance.GetLogger(typeof(CFMURouteFetcher));
        /// <summary>
        /// Cap passed to the route manager on every request; it defaults to 5 through the
        /// constructor.
        /// </summary>
        private int m_MaxNumberOfRoutes;


        public CFMURouteFetcher(CRouteDataController parent, int maxNumberOfRoutes = 5) : base(parent, RouteTypeFlags.CFMU)
        {
            m_MaxNumberOfRoutes = maxNumberOfRoutes;
            // The worker is inherited, so whoever starts it must pass a GenerateRouteArgs as the
            // argument. Any other argument makes this handler do nothing and leaves Result null.
            routeBackgroundUpdateWorker.DoWork += routeBackgroundUpdateWorker_DoWork;
        }
        private void routeBackgroundUpdateWorker_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            // Only this argument type is handled; flight rules and type of flight are read from
            // it, not from the parent controller.
            if (e.Argument is GenerateRouteArgs)
            {
                GenerateRouteArgs args = (GenerateRouteArgs)e.Argument;
                try
                {
                    ObservableCollection<EFlightRoute> routes = GenerateRoutes(
                                                            args.DepartureAirport, 
                                                            args.DestinationAirport, 
                                                            args.Flightlevel, 
                                                            args.DepartureTime, 
                                                            args.Aircraft, 
                                                            args.FlightRules, 
                                                            args.TypeOfFlight);
                    e.Result = routes;
                }
                catch(Exception ex)
                {
                    m_log.WarningFormat("Error while fetching routes: {0}", ex);
                    // The exception is handed back as the result rather than rethrown, so the
                    // completion side must check whether Result is a route collection or an
                    // exception.
                    e.Result = ex;
                }
            }
        }

        /// <summary>
        /// Generates routes between two airports, by a given flight level and a set of flight rules. 
        /// </summary>
        /// <param name="departureAirport">The departure airport.</param>
        /// <param name="destinationAirport">The destination airport.</param>
        /// <param name="flightLevel">The flight level.</param>
        /// <param name="departureTime">The departure time.</param>
        /// <param name="aircraft">The aircraft.</param>
        /// <param name="flightRules">The flight rules.</param>
        /// <param name="typeOfFlight">Type of the flight.</param>
        /// <returns>Returns an observable collection of routes.</returns>
        private ObservableCollection<EFlightRoute> GenerateRoutes(EAirport departureAirport, EAirport destinationAirport, int flightLevel, DateTime departureTime, EAircraft aircraft, IEFlightRules flightRules, IEATCTypeOfFlight typeOfFlight)
        {
            // Because && binds tighter than ||, this reads: same airport object, or both positions
            // known and less than 25 apart. For example, a distance of 10 returns an empty list
            // without calling the route manager. When a position is missing, only the reference
            // check applies.
            if (ReferenceEquals(departureAirport, destinationAirport) || departureAirport.Position != null &&
                destinationAirport.Position != null &&
                departureAirport.Position.CalcDistanceTo(destinationAirport.Position, true) < 25)
            {
                return new ObservableCollection<EFlightRoute>();
            }
            var cfmuRoutes = routeManager.GetCFMURoutes(
                                                        departureAirport, 
                                                        destinationAirport, 
                                                        aircraft, 
                                                        flightRules, 
                                                        typeOfFlight, 
                                                        flightLevel, 
                                                        departureTime, 
                                                        m_MaxNumberOfRoutes);

            // The trailing true is passed through unchanged to the inherited conversion.
            ObservableCollection<EFlightRoute> convertedRoutes = ConvertRoutes(
                                                    cfmuRoutes,
                                                    departureAirport,
                                                    destinationAirport, true);
            // OfType skips null entries, and ToList takes a snapshot before each remaining route's
            // RouteSource is set.
            convertedRoutes.OfType<EFlightRoute>().ToList().ForEach(r => r.RouteSource = GetRouteSource());
            return convertedRoutes;
        }

        /// <summary>
        /// Tells the base factory that this fetcher produces its routes through the background
        /// worker.
        /// </summary>
        public override bool UsesBackgroundGeneration=> true;

        protected ERouteSource GetRouteSource()
        {
            return ERouteSource.CFMURouteSource;
        }
    }
}
