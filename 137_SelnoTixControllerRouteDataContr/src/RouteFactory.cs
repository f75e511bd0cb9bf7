/*
 * Builds flight routes for a route data controller, either by running a background load or by
 * converting stored legacy routes into validated EFlightRoute objects. A generation request clears
 * the route bag, marks generation as running and notifies the parent, then starts the background
 * worker with arguments taken from the parent's flight data. Routes can arrive one at a time
 * through RouteReceived or all at once when the worker completes, and each change is reported back
 * to the parent. A request made while a load is running sets ShouldRestart, so the completion
 * handler discards that result and starts a new load. Derived factories supply the actual
 * background work and may override validation, conversion and completion handling.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.StoredRoutesFoundation;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;
using ConfigurationUtilities;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// Base class for the route sources a route data controller holds; each instance is tied to one
    /// parent controller and one route type flag, and keeps its current routes in a thread-safe bag
    /// that is replaced, not emptied, whenever it is reset.
    /// </summary>
    public abstract class RouteFactory : IDisposable
    {
        private readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(RouteFactory));
        private readonly ASLog m_log = ASLogManager.Instance.GetLogger(typeof(RouteFactory));

        /// <summary>
        /// Both the completion handler and RouteReceived write to this bag, so it is a concurrent
        /// collection; resets swap in a new bag instead of clearing the old one.
        /// </summary>
        protected ConcurrentBag<EFlightRoute> Routes;
        /// <summary>
        /// A single worker per factory, so only one background load can run at a time;
        /// StartRouteLoad checks IsBusy before starting it.
        /// </summary>
        protected BackgroundWorker routeBackgroundUpdateWorker;
        private bool m_IsRouteGenerationInProgress;

        public RouteFactory(ICRouteDataController parent, RouteTypeFlags routeTypeFlag)
        {
            Parent = parent;
            RouteTypeFlag = routeTypeFlag;
            Routes = new ConcurrentBag<EFlightRoute>();
            routeBackgroundUpdateWorker = new BackgroundWorker();
            // Removing the handler before adding it keeps it attached to the worker only once.
            routeBackgroundUpdateWorker.RunWorkerCompleted -= OnBackgroundWorkerCompleted;
            routeBackgroundUpdateWorker.RunWorkerCompleted += OnBackgroundWorkerCompleted;
        }

        /// <summary>
        /// Handles the end of a background load: it either publishes the result and reports
        /// completion, or, when a restart was requested meanwhile, throws the result away and
        /// starts over with current parent data. Any exception here is logged as a warning and not
        /// passed on.
        /// </summary>
        protected virtual void OnBackgroundWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                if (!ShouldRestart)
                {
                    // A result is taken as routes when it is an IEnumerable<EFlightRoute> and as a
                    // failure when it is an Exception; a result of any other type leaves Routes
                    // unchanged but still ends generation below.
                    if (e != null && e.Result != null)
                    {
                        var serviceResponse = e.Result as IEnumerable<EFlightRoute>;
                        if (serviceResponse != null)
                        {
                            // The routes from the worker replace any routes added earlier through
                            // RouteReceived during the same load.
                            Routes = new ConcurrentBag<EFlightRoute>(serviceResponse);
                        }
                        else
                        {
                            var exception = e.Result as Exception;
                            if (exception != null)
                            {
                                s_Log.CriticalError("Exception in route factory", exception);

                                // ASException failures go to the parent's route generation handler
                                // as they are; any other exception is wrapped in a
                                // CFMURouteGenerationException and reported as a general error.
                                if (e.Result is ASException)
                                {
                                    Parent.OnRouteGenerationException(this, e.Result as ASException);
                                }
                                else
                                {
                                    var exceptionToThrow = new CFMURouteGenerationException("An error occurred during CFMU route generation", exception);
                                    Parent.OnExceptionoccurred(exceptionToThrow);
                                }
                            }
                        }
                    }
                    else
                    {
                        m_log.Warning("Route result was null");
                        Routes = new ConcurrentBag<EFlightRoute>();
                    }

                    // Reached for every non-restart outcome, including failures, so the
                    // in-progress flag is cleared and the parent is told the routes changed even
                    // when none were produced.
                    IsRouteGenerationInProgress = false;
                    Parent.OnRoutesUpdated(this);
                }
                else
                {
                    // The flag is cleared before restarting so the next completion publishes its
                    // result instead of restarting again.
                    ShouldRestart = false;
                    Routes = new ConcurrentBag<EFlightRoute>();
                    StartRouteLoad();
                }
            }
            catch (Exception exception)
            {
                m_log.Warning("Unknown exception occured in route factory", exception);
            }
        }

        /// <summary>
        /// Adds one route as soon as it is available: the parent first strips SIDs and STARs that
        /// do not suit the route, then the route is stored and the parent is notified. Null routes
        /// are ignored, and exceptions are logged, not rethrown.
        /// </summary>
        protected void RouteReceived(EFlightRoute routeServiceRoute)
        {
            try
            {
                if (routeServiceRoute == null)
                {
                    return;
                }

                Parent.RemoveInappropriateSidStarForRoute(routeServiceRoute);

                Routes.Add(routeServiceRoute);

                Parent.OnRouteAdded(this, routeServiceRoute);
            }
            catch (Exception exception)
            {
                m_log.Warning("Unknown exception occured in route factory", exception);
            }
        }

        /// <summary>
        /// Starts generation only if this factory's flag is requested, or if the factory's flag is
        /// None, which makes it take part in every request. For example, a factory flagged for one
        /// route type returns at once when called with flags that do not include that type.
        /// </summary>
        public virtual void GenerateRoutes(RouteTypeFlags routeTypeFlags)
        {
            if (RouteTypeFlag != RouteTypeFlags.None && !routeTypeFlags.HasFlag(RouteTypeFlag))
            {
                return;
            }

            if (!IsRouteGenerationInProgress)
            {
                InitializeRouteGeneration();
                StartRouteLoad();
            }
            else
            {
                // A load is already running, so its result will be dropped and a new load started
                // by the completion handler.
                ShouldRestart = true;
            }
        }

        /// <summary>
        /// Collects the request from the parent's current state, so a restart picks up changes made
        /// since the first request.
        /// </summary>
        private void StartRouteLoad()
        {
            var args = new GenerateRouteArgs(Parent.FlightSpecification.User, Parent.DepartureAirport as EAirport, Parent.DestinationAirport as EAirport, Parent.Flightlevel,
                                             Parent.FlightSpecification.Aircraft as Domain.Aircraft.EAircraft,
                                             Parent.DepartureTime, Parent.GetFlightRules(), Parent.FlightSpecification.ATCTypeOfFlight, Parent.ShowAllRouteTypes, Parent.MelMaxFlightlevel);

            // If the worker is busy nothing is done here; the running load's completion handler
            // finishes or restarts generation.
            if (!routeBackgroundUpdateWorker.IsBusy && AreArgsValid(args))
            {
                routeBackgroundUpdateWorker.RunWorkerAsync(args);
            }
            else if (!routeBackgroundUpdateWorker.IsBusy)
            {
                // Invalid arguments end generation at once with the empty bag set up earlier, and
                // the parent is still told that routes were updated.
                IsRouteGenerationInProgress = false;
                Parent.OnRoutesUpdated(this);
            }
        }

        /// <summary>
        /// Only ELegacyRoute items are converted, through their OldRoute; other IELegacyRoute types
        /// are skipped without notice, and the requested flight level is 0.
        /// </summary>
        public ObservableCollection<EFlightRoute> ConvertRoutes(IEnumerable<IELegacyRoute> routes, EAirport departureAirport, EAirport destinationAirport, bool validateRoute = true)
        {
            return ConvertRoutes(routes.OfType<ELegacyRoute>().Select(r => r.OldRoute), departureAirport, destinationAirport, 0, validateRoute: validateRoute);
        }

        /// <summary>
        /// Converts legacy stored routes to new EFlightRoute objects.
        /// </summary>
        /// <param name="shouldAllowReturningInvalidRoutes">Should be true if you need the method to return all routes without validation.</param>
        public ObservableCollection<EFlightRoute> ConvertRoutes(IEnumerable<clsStoredRoute> routes, EAirport departureAirport, EAirport destinationAirport, int requestedFlightLevel = 0, bool shouldAllowReturningInvalidRoutes = false, bool validateRoute = true)
        {
            // Each stored route is converted, given the parent's flight rules, optionally checked
            // with the navigation route validator, and kept only if it passes. Without a parent
            // flight specification the result is an empty collection.
            var resultRoutes = new ObservableCollection<EFlightRoute>();

            if (Parent?.FlightSpecification == null)
            {
                return resultRoutes;
            }

            var routeValidator = new RouteValidator(Parent.DepartureTime, Parent.FlightSpecification.User);
            var shouldAlwaysConnectApproachesToStars = ConfigurationHelper.GetConfiguration(Parent.FlightSpecification.User).Features.ShouldAlwaysConnectApproachesToStarsBool;
            var shouldAddApproachEnrouteTransitionsToSTARList = ConfigurationHelper.GetConfiguration(Parent.FlightSpecification.User).Features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;

            foreach (var legacyRoute in routes)
            {
                // A stored route with no flight level takes the requested one; with the default of
                // 0 its FL becomes "0".
                if (string.IsNullOrEmpty(legacyRoute.FL))
                {
                    legacyRoute.FL = requestedFlightLevel.ToString();
                }

                var newRoute = ConvertRouteFromLegacy(Parent.FlightSpecification.User,
                                                      Parent.DepartureTime,
                                                      departureAirport,
                                                      destinationAirport,
                                                      legacyRoute,
                                                      shouldAddApproachEnrouteTransitionsToSTARList,
                                                      shouldAlwaysConnectApproachesToStars);

                newRoute.FlightRules = Parent.GetFlightRules();
                // The flight rules carry the flight level of the converted route, not the
                // requested level.
                newRoute.FlightRules.Flightlevel = newRoute.FlightLevel;

                bool isValid = true;

                // Validation runs only when validateRoute is true and
                // shouldAllowReturningInvalidRoutes is false; otherwise every converted route is
                // kept.
                if (validateRoute && !shouldAllowReturningInvalidRoutes)
                {
                    var validationResult = routeValidator.ValidateRoute(Parent.DepartureTime, Parent.FlightSpecification.User, newRoute.FlightLevel.ToString(CultureInfo.InvariantCulture),
                                                                        newRoute.DepartureAirport.Airport.Identifier, newRoute.DestinationAirport.Airport.Identifier, newRoute.ATCRoute,
                                                                        true, null);
                    // A validation result whose IsValid is null counts as invalid.
                    isValid = validationResult.IsValid.HasValue && validationResult.IsValid.Value;

                    if (isValid)
                    {
                        // The distance reported by the validator is stored in nautical miles on
                        // the kept route.
                        newRoute.RouteDistance = ASLength.Create(new NauticalMile(), validationResult.RouteDistance);
                    }
                }

                if (isValid)
                {
                    resultRoutes.Add(newRoute);
                }
                else
                {
                    m_log.Info("Ignoring route since it failed NAV validation. ATC string was: " + newRoute.ATCRoute);
                }

                // Routes that fail validation are also given the optimized route id, but they are
                // not in the returned collection.
                newRoute.OptimizedRouteId = legacyRoute.OptimizedRouteId;
            }

            return resultRoutes;
        }

        /// <summary>
        /// Builds the SID/STAR calculation settings from the flight specification and the parent's
        /// selected runways (an empty identifier when a runway is not set), applies the two feature
        /// switches, and converts the stored route with the SIDs and STARs that must not be used at
        /// the two airports.
        /// </summary>
        protected virtual EFlightRoute ConvertRouteFromLegacy(IUser user, DateTime departureTime, EAirport departureAirport, EAirport destinationAirport, clsStoredRoute route, bool shouldAddApproachEnrouteTransitionsToSTARList, bool shouldAlwaysConnectApproachesToStars)
        {
            var flightSpec = Parent.FlightSpecification as EFlightSpecification;
            var calculationSpecification =
                ((IEFlightSpecification) flightSpec).GetSidStarCalculationSpecification(Parent == null || Parent.DepartureRunway == null ? string.Empty : Parent.DepartureRunway.Identifier,
                                                                                        Parent == null || Parent.DestinationRunway == null ? string.Empty : Parent.DestinationRunway.Identifier);

            calculationSpecification.ShouldAddApproachEnrouteTransitionsToSTARList = shouldAddApproachEnrouteTransitionsToSTARList;
            calculationSpecification.ShouldAlwaysConnectApproachesToStars = shouldAlwaysConnectApproachesToStars;

            var allNoUseSids = GetAllNoUseSidsForUser(user);
            var allNoUseStars = GetAllNoUseStarsForUser(user);

            // The no-use lookups are indexed by the airports passed in; the helpers below only add
            // empty entries for the parent's departure and destination airports.
            return route.ToFlightRoute(user, departureTime, departureAirport, destinationAirport, flightSpec.FlightRules, calculationSpecification,
                                       allNoUseSids[departureAirport.Identifier], allNoUseStars[destinationAirport.Identifier]);
        }

        /// <summary>
        /// Returns an empty list when the parent is not a CRouteDataController or has no flight
        /// data controller; otherwise resolves the flight's via entries to points using navigation
        /// data for the departure time.
        /// </summary>
        protected List<IPoint> GetViaPoints()
        {
            var viaPoints = new List<IPoint>();

            if (!(Parent is CRouteDataController rdc))
            {
                return viaPoints;
            }

            var fdc = rdc.FlightDataController;

            if (fdc == null)
            {
                return viaPoints;
            }

            var viaNotVias = fdc.GetViaNotViaData(fdc.FlightSpec).ToList();
            var navigationManager = NavigationDataManagerAccessor.Instance(rdc.DepartureTime, true);
            return viaNotVias.GetViaPoints(navigationManager);
        }

        /// <summary>
        /// Same lookup as GetViaPoints, but resolves the entries to avoid instead of the ones to
        /// pass through.
        /// </summary>
        protected List<IPoint> GetNotViaPoints()
        {
            var notViaPoints = new List<IPoint>();

            if (!(Parent is CRouteDataController rdc))
            {
                return notViaPoints;
            }

            var fdc = rdc.FlightDataController;

            if (fdc == null)
            {
                return notViaPoints;
            }

            var viaNotVias = fdc.GetViaNotViaData(fdc.FlightSpec).ToList();
            var navigationManager = NavigationDataManagerAccessor.Instance(rdc.DepartureTime, true);
            return viaNotVias.GetNotViaPoints(navigationManager);
        }

        /// <summary>
        /// Returns the user's no-use SIDs as airport, then runway, then procedure identifiers, and
        /// makes sure an entry for the parent's departure airport exists. Each unavailable SID/STAR
        /// availability at that airport adds its procedure identifier to the list of every runway
        /// already listed for the airport.
        /// </summary>
        protected Dictionary<string, Dictionary<string, List<string>>> GetAllNoUseSidsForUser(IUser user)
        {
            var noUseSids = MSIDSTARAvailabilityManager.GetAllNoUseSidsForUser(user) ?? new Dictionary<string, Dictionary<string, List<string>>>();

            if (!noUseSids.ContainsKey(Parent.DepartureAirport.Identifier))
            {
                noUseSids.Add(Parent.DepartureAirport.Identifier, new Dictionary<string, List<string>>());
            }

            if (SidStarAvailabilities != null)
            {
                foreach (var availability in SidStarAvailabilities.Where(a => !a.IsAvailable && a.Airport != null && a.Airport.Identifier == Parent.DepartureAirport.Identifier))
                {
                    // Only runways already present are extended; when the departure airport entry
                    // was just created empty, no procedure is added.
                    foreach (var runwayIdentifier in noUseSids[Parent.DepartureAirport.Identifier].Keys)
                    {
                        if (!noUseSids[Parent.DepartureAirport.Identifier].ContainsKey(runwayIdentifier))
                        {
                            noUseSids[Parent.DepartureAirport.Identifier].Add(runwayIdentifier, new List<string>());
                        }

                        if (!string.IsNullOrEmpty(availability.ProcedureIdent))
                        {
                            noUseSids[Parent.DepartureAirport.Identifier][runwayIdentifier].Add(availability.ProcedureIdent);
                        }
                    }
                }
            }

            return noUseSids;
        }

        /// <summary>
        /// Mirrors GetAllNoUseSidsForUser for STARs at the parent's destination airport, using the
        /// same airport, runway, procedure nesting.
        /// </summary>
        protected Dictionary<string, Dictionary<string, List<string>>> GetAllNoUseStarsForUser(IUser user)
        {
            var allNoUseStars = MSIDSTARAvailabilityManager.GetAllNoUseStarsForUser(user) ?? new Dictionary<string, Dictionary<string, List<string>>>();

            if (!allNoUseStars.ContainsKey(Parent.DestinationAirport.Identifier))
            {
                allNoUseStars.Add(Parent.DestinationAirport.Identifier, new Dictionary<string, List<string>>());
            }

            if (SidStarAvailabilities != null)
            {
                foreach (var availability in SidStarAvailabilities.Where(a => !a.IsAvailable && a.Airport != null && a.Airport.Identifier == Parent.DestinationAirport.Identifier))
                {
                    foreach (var runwayIdentifier in allNoUseStars[Parent.DestinationAirport.Identifier].Keys)
                    {
                        if (!allNoUseStars[Parent.DestinationAirport.Identifier].ContainsKey(runwayIdentifier))
                        {
                            allNoUseStars[Parent.DestinationAirport.Identifier].Add(runwayIdentifier, new List<string>());
                        }

                        if (!string.IsNullOrEmpty(availability.ProcedureIdent))
                        {
                            allNoUseStars[Parent.DestinationAirport.Identifier][runwayIdentifier].Add(availability.ProcedureIdent);
                        }
                    }
                }
            }

            return allNoUseStars;
        }

        /// <summary>
        /// Returns the live bag; a later reset replaces the field, so callers holding this
        /// reference keep the old bag.
        /// </summary>
        public virtual ConcurrentBag<EFlightRoute> GetRoutes()
        {
            return Routes;
        }

        public virtual void ClearRoutes()
        {
            Routes = new ConcurrentBag<EFlightRoute>();
        }

        /// <summary>
        /// Only checks that a parent and both airports are set; aircraft, time and flight level are
        /// checked later by AreArgsValid.
        /// </summary>
        public virtual bool IsValid()
        {
            var valid = false;

            if (Parent != null && Parent.DepartureAirport != null && Parent.DestinationAirport != null)
            {
                valid = true;
            }

            return valid;
        }

        /// <summary>
        /// Called before StartRouteLoad so the parent sees the empty bag and the running state
        /// before any route arrives.
        /// </summary>
        protected virtual void InitializeRouteGeneration()
        {
            Routes = new ConcurrentBag<EFlightRoute>();
            IsRouteGenerationInProgress = true;
            Parent.OnUpdatingRoutes(this);
        }

        /// <summary>
        /// Requires an aircraft, both airports, a departure time later than DateTime.MinValue and a
        /// positive flight level; for example, a flight level of 0 makes the request invalid.
        /// </summary>
        protected virtual bool AreArgsValid(GenerateRouteArgs args)
        {
            var isValid = false;
            if ((args.Aircraft != null) && (args.DepartureAirport != null) && (args.DestinationAirport != null) && (args.DepartureTime > DateTime.MinValue) && (args.Flightlevel > 0)) {
                isValid = true;
            }

            return isValid;
        }

        public bool IsRouteGenerationInProgress
        {
            get => m_IsRouteGenerationInProgress;
            set => m_IsRouteGenerationInProgress = value;
        }

        /// <summary>
        /// Tells callers whether routes come from the background worker; derived factories may
        /// override it.
        /// </summary>
        public virtual bool UsesBackgroundGeneration => true;

        public string FactoryDescription { get; set; }
        /// <summary>
        /// Looked up through the user's application instance on every access, not cached.
        /// </summary>
        protected MRouteManager routeManager => ASConfiguration.EApplication.UserInstance(Parent.FlightSpecification.User).RouteManager as MRouteManager;
        protected ICRouteDataController Parent { get; set; }
        public RouteTypeFlags RouteTypeFlag { get; set; }
        /// <summary>
        /// Set while a load is running and cleared by the completion handler when it restarts the
        /// load.
        /// </summary>
        public bool ShouldRestart { get; set; }
        /// <summary>
        /// Per-flight SID/STAR availabilities; entries marked unavailable are added to the no-use
        /// lists, and null means none are added.
        /// </summary>
        public IEnumerable<IESIDSTARAvailability> SidStarAvailabilities { get; set; }

        #region Implementation of IDisposable

        /// <summary>
        /// Only a disposing call releases the background worker; the null check allows the worker
        /// field to have been cleared.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                routeBackgroundUpdateWorker?.Dispose();
            }
        }

        /// <inheritdoc />
        public void Dispose()
        {
            // Finalization is suppressed because all cleanup is done by this call.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
