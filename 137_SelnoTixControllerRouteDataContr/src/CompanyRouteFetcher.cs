/*
 * Loads stored company routes on a background worker and delivers those that fit the current
 * flight. Each run fetches every route from the user's company route repository and logs any
 * repository errors without stopping. It keeps routes whose departure and destination identifiers
 * match and whose route type fits the aircraft, then converts them through the inherited
 * ConvertRoutes. ConvertRouteFromLegacy is overridden here to supply SID/STAR settings from the
 * parent controller. If a MEL maximum flight level is given, higher routes are dropped. The rest
 * go to RouteReceived one by one, shortest first, until the route limit is hit. Failures are
 * logged and end the run early.
 */
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.Mediator;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.StoredRoutesFoundation;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;
using ASInterfaces.UserInterfaces;
using FastRouting;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Text;

namespace SelnoTix.Controller.RouteDataController
{
    public class CompanyRouteFetcher : RouteFactory
    {
        /// <summary>
        /// Resolved once in the constructor for the parent's user, then reused by every generation
        /// run.
        /// </summary>
        protected readonly SelnoTix.Domain.ASRoute.Mediator.IMRouteRepository m_CompanyRouteRepository;
        private readonly ASLog m_log = ASLogManager.Instance.GetLogger(typeof(CompanyRouteFetcher));
        /// <summary>
        /// A value of zero or less means no limit; see HasMaxNumberOfRoutesBeenReached.
        /// </summary>
        private int m_MaxNumberOfRoutes;

        public CompanyRouteFetcher(CRouteDataController parent, int maxNumberOfRoutes = 5) : base(parent, RouteTypeFlags.Company)
        {
            m_MaxNumberOfRoutes = maxNumberOfRoutes;
            m_CompanyRouteRepository = routeManager.GetCompanyRouteRepository(parent.User);

            // Removing before adding keeps at most one subscription of this instance's handler on
            // the inherited worker.
            routeBackgroundUpdateWorker.DoWork -= routeBackgroundUpdateWorker_DoWork;
            routeBackgroundUpdateWorker.DoWork += routeBackgroundUpdateWorker_DoWork;
        }


        /// <summary>
        /// On success this sets no e.Result, because routes are delivered one at a time through
        /// RouteReceived. Only a thrown exception is placed in Result.
        /// </summary>
        private void routeBackgroundUpdateWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            if (e.Argument is GenerateRouteArgs)
            {
                try
                {
                    GenerateRouteArgs args = (GenerateRouteArgs)e.Argument;
                    GenerateRoutes(args.DepartureAirport, args.DestinationAirport, args.Flightlevel, args.MelMaxFlightlevel, args.Aircraft, args.AllRouteTypes);
                }
                catch (Exception ex)
                {
                    m_log.WarningFormat("Error while fetching company routes: {0}", ex);
                    e.Result = ex;
                }
            }
        }

        /// <summary>
        /// Runs on the worker thread. Any early return simply delivers no routes, and the
        /// repository is read even when an airport is missing.
        /// </summary>
        private void GenerateRoutes(EAirport departureAirport, EAirport destinationAirport, int flightLevel, int? melMaxFlightlevel, EAircraft aircraft, bool allRouteTypes)
        {
            // The current local time is passed to the repository on each run.
            DateTime timestampOfCallToRouteService = DateTime.Now;

            RouteRepositoryResult getAllRoutesResult = m_CompanyRouteRepository.GetAllRoutes(timestampOfCallToRouteService);
            // Repository errors are only logged as one warning. Whatever routes were returned are
            // still used.
            if (getAllRoutesResult.Errors != null && getAllRoutesResult.Errors.Any())
            {
                StringBuilder errors = new StringBuilder("Errors occured during load of company routes:");
                errors.AppendLine();
                foreach (string error in getAllRoutesResult.Errors)
                {
                    errors.AppendLine(error);
                }
                m_log.Warning(errors.ToString());
            }

            
            if (departureAirport == null || destinationAirport == null) return;
            List<clsStoredRoute> usableCompanyRoutes = null;
            // With no aircraft or no aircraft route type, an empty string is passed, and
            // GetUsableRoutes then accepts routes of any type.
            var aircraftRouteType = aircraft == null || aircraft.RouteType == null ? "" : aircraft.RouteType;
            try
            {
                usableCompanyRoutes = GetUsableRoutes(getAllRoutesResult.Routes, departureAirport.Identifier,
                    destinationAirport.Identifier, allRouteTypes, aircraftRouteType);
            }
            catch(Exception ex)
            {
                m_log.Debug(ex.ToString());
                return;
            }


            ObservableCollection<EFlightRoute> convertedRoutes = new ObservableCollection<EFlightRoute>();

            try
            {
                var shouldAlwaysConnectApproachToStars = true;
                // The arguments 0, always-connect-approaches-to-STARs and true are forwarded to
                // the inherited conversion. A conversion exception is logged at debug level and
                // ends the run.
                convertedRoutes = ConvertRoutes(
                                                usableCompanyRoutes,
                                                departureAirport,
                                                destinationAirport,
                                                0,
                                                shouldAlwaysConnectApproachToStars, 
                                                true);
            }
            catch (Exception ex)
            {
                m_log.Debug(ex.ToString());
                return;
            }

            convertedRoutes.OfType<EFlightRoute>().ToList().ForEach(r => r.RouteSource = GetRouteSource());

            // MEL filter keeps routes whose flight level is at most the limit. For example, with a
            // limit of 250, routes at 240 and 250 stay and a route at 260 is dropped.
            if (melMaxFlightlevel != null && convertedRoutes != null && convertedRoutes.Count > 0)
            {
                var correctRoutes = new ObservableCollection<EFlightRoute>();
                foreach (var item in convertedRoutes)
                {
                    if(item.FlightLevel <= (melMaxFlightlevel))
                        correctRoutes.Add(item);
                }

                convertedRoutes = correctRoutes;
            }
            if (convertedRoutes.Count > 0)
            {
                // Shortest routes are offered first. The limit is checked against the current
                // Routes count before each delivery. With a limit of 5 and 3 routes already
                // present, the first two are delivered and the loop skips the rest.
                foreach(EFlightRoute route in convertedRoutes.OrderBy(r => r.RouteDistance))
                {
                    if (!HasMaxNumberOfRoutesBeenReached(Routes.Count))
                    {
                        RouteReceived(route);
                    }
                }
            }

        }

        private bool HasMaxNumberOfRoutesBeenReached(int routesCount)
        {
            // Zero or negative means unlimited: with a limit of 0 this always returns false.
            if (m_MaxNumberOfRoutes <= 0) return false;
            if (routesCount >= m_MaxNumberOfRoutes) return true;
            return false;
        }

        /// <summary>
        /// Identifier and route type comparisons use string ==, which is exact and case-sensitive.
        /// A stored route with no RouteType passes only when allRouteTypes is set or the aircraft
        /// type is empty.
        /// </summary>
        private List<clsStoredRoute> GetUsableRoutes(IEnumerable<clsStoredRoute> allRoutes, 
                                                     string departureAirportICAOCode, 
                                                     string destinationAirportICAOCode, 
                                                     bool allRouteTypes, 
                                                     string aircraftRouteType)
        {
            var companyRoutes = new List<clsStoredRoute>();
            try
            {
                companyRoutes = allRoutes.Where(route => route != null
                                                         && route.Adep != null
                                                         && route.Adep == departureAirportICAOCode
                                                         && route.Dest != null
                                                         && route.Dest == destinationAirportICAOCode
                                                         && (allRouteTypes
                                                             || string.IsNullOrEmpty(aircraftRouteType)
                                                             || (!string.IsNullOrEmpty(aircraftRouteType) &&
                                                                 !string.IsNullOrEmpty(route.RouteType) &&
                                                                 route.RouteType == aircraftRouteType))).ToList();
            }
            catch (Exception ex)
            {
                // Any exception during filtering, including a null route list, is logged and
                // yields an empty list.
                m_log.Debug($"Error getting usable company routes", ex);
            }
            return companyRoutes;

        }

        /// <summary>
        /// Converts one stored route into a company flight route. The SID/STAR calculation settings
        /// are built from the parent controller's departure and destination runways, using an empty
        /// identifier when a runway is not set. The two flags passed in are then copied onto those
        /// settings.
        /// </summary>
        protected override EFlightRoute ConvertRouteFromLegacy(IUser user, DateTime departureTime,
                                                      EAirport departureAirport, EAirport destinationAirport, 
                                                      clsStoredRoute route, bool shouldAddApproachEnrouteTransitionsToSTARList, bool shouldAlwaysConnectApproachesToStars)
        {
            IESIDSTARCalculationSpecification sidStarCalcSpec = null;
          

            var parentController = Parent as CRouteDataController;
            if (parentController != null)
            {
                var depRunwayIdent = parentController.DepartureRunway == null ? string.Empty : parentController.DepartureRunway.Identifier;
                var arrRunwayIdent = parentController.DestinationRunway == null ? string.Empty : parentController.DestinationRunway.Identifier;

                sidStarCalcSpec = parentController.FlightSpecification.GetSidStarCalculationSpecification(
                    depRunwayIdent,
                    arrRunwayIdent);
              

                sidStarCalcSpec.ShouldAlwaysConnectApproachesToStars = shouldAlwaysConnectApproachesToStars;
                sidStarCalcSpec.ShouldAddApproachEnrouteTransitionsToSTARList = shouldAddApproachEnrouteTransitionsToSTARList;
                
            }
            // The no-use SID list is looked up by the departure identifier, and the STAR list by
            // the destination identifier.
            var allNoUseSids = GetAllNoUseSidsForUser(user);
            var allNoUseStars = GetAllNoUseStarsForUser(user);

            

            // Flight rules come from the parent controller's GetFlightRules, so a subclass's rule
            // switching applies here too.
            return route.ToCompanyFlightRoute(user,
                departureTime, 
                departureAirport,
                destinationAirport,
                parentController.GetFlightRules(), 
                sidStarCalcSpec,
                allNoUseSids[departureAirport.Identifier], 
                allNoUseStars[destinationAirport.Identifier]);
        }

        public override bool UsesBackgroundGeneration => true;


        protected ERouteSource GetRouteSource()
        {
            return RouteSource;
        }
        /// <summary>
        /// Static so code outside a fetcher instance can recognise company routes by their source;
        /// GetRouteSource returns the same value.
        /// </summary>
        public static ERouteSource RouteSource
        {
            get
            {
                return ERouteSource.CompanyRouteSource;
            }
        }

       


    }
}
