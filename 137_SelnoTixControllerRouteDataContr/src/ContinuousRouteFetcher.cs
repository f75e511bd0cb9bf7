/*
 * The constructor hooks DoWork of the background worker inherited from RouteFactory. DoWork takes
 * GenerateRouteArgs, sends one request to the routes fetcher service, and wraps each returned ATC
 * route as a stored route. It converts them and passes them on shortest first through
 * RouteReceived until the cap is reached. The worker's result is the Routes collection on success,
 * or an exception object on failure. Whatever handles the worker's completion therefore has to
 * check the result's type.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using SelnoTix.Controller.RouteDataController.Exceptions;
using SelnoTix.Controller.RouteDataController.RouteService;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.RoutesFetcher.Client;
using SelnoTix.RoutesFetcher.Client.Exceptions;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// Fetches the route service routes of the leg from the routes-fetcher service on the background
    /// worker and hands each one on as soon as it is converted, shortest first, up to the cap.
    /// </summary>
    public class ContinuousRouteFetcher : RouteFactory
    {
        private readonly int m_MaxNumberOfRoutes;

        /// <summary>
        /// Any maxNumberOfRoutes of zero or less turns the cap off, because the break only applies
        /// when the cap is positive.
        /// </summary>
        public ContinuousRouteFetcher(ICRouteDataController parent, int maxNumberOfRoutes = 5) : base(parent, RouteTypeFlags.DirectRoute)
        {
            m_MaxNumberOfRoutes = maxNumberOfRoutes;
            routeBackgroundUpdateWorker.DoWork += routeBackgroundUpdateWorker_DoWork;
        }

        private void routeBackgroundUpdateWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Any other argument type returns at once and leaves the worker's result null.
            if (!(e.Argument is GenerateRouteArgs args))
            {
                return;
            }

            try
            {
                GenerateRoutes(args);
                e.Result = Routes;
            }
            catch (RoutesFetcherException ex)
            {
                // Fetcher failures are stored in the result as a critical
                // ASRouteGenerationException naming the destination, not rethrown.
                e.Result = new ASRouteGenerationException(SeverityLevel.Critical, "Route service routes to " + Parent.WhereDoTheRoutesGoTo + " could not be fetched: " + ex.Message, ex);
            }
            catch (Exception ex)
            {
                // Any other failure, including an invalid cast of the flight specification, is
                // logged as a warning and returned unchanged as the result.
                ASLogManager.Instance.GetLogger(typeof(ContinuousRouteFetcher)).WarningFormat("Error while fetching route service routes: {0}", ex);
                e.Result = ex;
            }
        }

        private void GenerateRoutes(GenerateRouteArgs args)
        {
            var flightSpecification = Parent.FlightSpecification;
            var request = RouteRequestFactory.CreateRequest(args.DepartureAirport.Identifier, args.DestinationAirport.Identifier, args.Flightlevel, args.DepartureTime,
                args.Aircraft, ((EFlightSpecification)flightSpecification).TakeOffMassLimit, args.FlightRules, flightSpecification);

            var response = new RoutesFetcherClient(WebServiceFactoryFacade.GetRoutesFetcherServiceAddress()).GetRoutes(request);

            // A null response or null route list gives an empty list, so nothing is received and
            // the result is Routes as it stands.
            var storedRoutes = (response?.Routes ?? new RoutesFetcherRoute[0]).Select(r => new clsStoredRoute
            {
                Adep = args.DepartureAirport.Identifier,
                Dest = args.DestinationAirport.Identifier,
                Route = r.AtcRoute,
                CompanyRoute = false,
                PPSName = args.User.CurrentAccount.Name,
            }).ToList();

            // Sorting comes before the cap, so with a cap of 5 and 8 converted routes the 5
            // shortest go on. The cap is checked against Routes.Count, so routes already in the
            // collection count towards it.
            foreach (var route in ConvertRoutes(storedRoutes, args.DepartureAirport, args.DestinationAirport, args.Flightlevel).OrderBy(r => r.RouteDistance))
            {
                if (m_MaxNumberOfRoutes > 0 && Routes.Count >= m_MaxNumberOfRoutes)
                {
                    break;
                }

                // The source is set before RouteReceived so receivers see it as a route service
                // route.
                route.RouteSource = ERouteSource.RouteServiceRouteSource;
                RouteReceived(route);
            }
        }
    }
}
