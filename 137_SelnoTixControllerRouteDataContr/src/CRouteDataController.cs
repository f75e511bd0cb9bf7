/*
 * Keeps a set of route generators for one flight leg and refreshes them when the observed
 * CFlightDataController reports that the flight changed. Update checks the aircraft, airports,
 * departure time, flight level and runways against a snapshot taken at the last retrieval, then
 * clears and regenerates only the factories picked by RouteTypeFlags. Factories report back
 * through OnRoutesUpdated, OnRouteAdded and OnRouteGenerationCompleted, which raise
 * RoutesAvailable and RouteUpdateCompleted and queue route comparisons on the flight data
 * controller. ATC route strings are resolved, checked by RouteValidator and by
 * MNMFlightValidationManager after being rewritten, and given SID, STAR and approach items built
 * from scratch clones. Derived classes supply the leg's airports, runways, level and selected
 * route.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Controller.DataController;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.RouteDataController.Exceptions;
using SelnoTix.Controller.RouteDataController.Resources;
using SelnoTix.Controller.RouteDataController.RouteFactories;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Validation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;
using CErrorController;
using ConfigurationUtilities;
using NavLookup;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// Base for the per-leg route controllers. A few branches depend on the concrete type:
    /// CPDPRouteDataController skips NM validation, and CDestinationRouteDataController gets
    /// RIF-only factories and ZZZZ designator handling. Subscribes to its flight data controller as
    /// an observer.
    /// </summary>
    public abstract class CRouteDataController : CThreadedDataController, IObserver, ICRouteDataController, IDisposable, INotifyPropertyChanged
    {
        #region private properties

        /// <summary>
        /// Serializes the body of Update so that two change notifications are never processed at
        /// the same time.
        /// </summary>
        private readonly object _updateLock = new object();
        /// <summary>
        /// Held for the whole clear-and-regenerate step, so two refreshes cannot interleave their
        /// ClearRoutes and GenerateRoutes calls.
        /// </summary>
        private readonly object _mRefreshLock = new object();
        /// <summary>
        /// Guards only the in-progress check before RouteUpdateCompleted is raised. The event
        /// itself is raised outside the lock.
        /// </summary>
        private readonly object _shouldRaiseUpdateLock = new object();
        /// <summary>
        /// Selected route seen at the end of the last Update. A different reference on the next
        /// Update turns vertical profile optimization off.
        /// </summary>
        private EFlightRoute _lastRoute = null;
        /// <summary>
        /// Becomes true in SetNewValues. Until then Update refreshes routes even when no input
        /// changed, and it also reacts to FlightLogChangedEvent.
        /// </summary>
        private bool _hasRetrievedRoutes = false;
        /// <summary>
        /// Gate checked by both ForceRouteRefresh overloads. The three-argument constructor opens
        /// it only when WasUploadedToCrewbriefing is exactly false. A missing controller or spec
        /// leaves it closed. Only ForceRouteRefresh(true) can open it later.
        /// </summary>
        private bool _allowRouteRetrieval = false;
        /// <summary>
        /// Source list for GetManualRouteInvocationItems. Dispose sets it to null.
        /// </summary>
        private List<RouteFactory> m_ManualRouteFactory = new List<RouteFactory>();
        /// <summary>
        /// Snapshot of the inputs used at the last retrieval, compared by HasValuesChanged and
        /// HasRunwaysChanged. The empty and MinValue starting values make the first real values
        /// count as a change.
        /// </summary>
        private string m_OldADEP = "";
        private string m_OldADEPRunway = "";
        private string m_OldDEST = "";
        private string m_OldDESTRunway = "";
        private DateTime m_OldDepartureTime = DateTime.MinValue;
        private string m_OldAircraft = "";
        /// <summary>
        /// Backing field for the lazily built AtcRouteResolverManager property. It stays null until
        /// both the departure time and the user are known.
        /// </summary>
        private ATCRouteResolverManager m_AtcRouteResolverManager;
        private CFlightDataController _flightDataController;
        /// <summary>
        /// Created on the first CreateRouteFactories call and reused afterwards. While it is null,
        /// IsRouteGenerationInProgress reports false and the clear and update helpers throw
        /// ApplicationException.
        /// </summary>
        private List<RouteFactory> m_RouteFactories;
        /// <summary>
        /// Assigned only by the three-argument constructor. It is read when the factories are
        /// created, when the route type flags are initialised, and in OnRouteAdded.
        /// </summary>
        private readonly FeaturesSettings m_settings;

        #endregion

        #region abstract properties

        /// <summary>
        /// Supplied by the derived controller for the leg it handles. These members are read again
        /// on every change check and validation rather than being cached here.
        /// </summary>
        public abstract IFlightRouteController FlightRouteController { get; }

        public abstract IEFlightRules GetFlightRules();

        public abstract string WhereDoTheRoutesGoTo { get; }
        public abstract IAirport DepartureAirport { get; }
        public abstract ERunway DepartureRunway { get; }
        public abstract IAirport DestinationAirport { get; }
        public abstract ERunway DestinationRunway { get; }
        /// <summary>
        /// Must be greater than zero before StartRouteRefresh regenerates routes and before
        /// HasValuesChanged or HasRunwaysChanged can report a change.
        /// </summary>
        public abstract int Flightlevel { get; }
        public abstract void SetFlightlevel(int newFlightlevel);
        public abstract int? MelMaxFlightlevel { get; }
        public abstract DateTime DepartureTime { get; }
        /// <summary>
        /// Compared by reference with _lastRoute in Update. Replacing it with an equal but distinct
        /// object still counts as a route change.
        /// </summary>
        public abstract EFlightRoute SelectedRoute { get; }
        protected abstract SpecificRouteType GetSpecificRouteType();

        #endregion

        #region abstract methods

        /// <summary>
        /// Internal hook for derived classes. The public overload below takes an explicit
        /// SpecificRouteType and raises RouteChanged itself.
        /// </summary>
        internal abstract void RaiseRouteChangedEvent(EFlightRoute route);
        internal abstract void FlightDataController_RouteChanged(object sender, EventArgs e);

        #endregion

        #region Public properties

        /// <summary>
        /// String containing via route points that route generation must incorportate
        /// Points are separated by a space sign and can be A-A name or lat/lon: N56/E014
        /// ATC type airways are supported
        /// </summary>
        public string ViaPoints { get; set; }

        /// <summary>
        /// String containing FIRs that route generation must not go via
        /// FIRs are separated by a comma or a space sign
        /// </summary>
        public string NotViaFIRs { get; set; }

        /// <summary>
        /// String containing points that route generation must not go via. Points are given as A-A names
        /// Points are separated by a comma or a space sign
        /// </summary>
        public string NotViaPoints { get; set; }

        /// <summary>
        /// During route generation a route between two airports can be found in multiple ways
        /// that may result in more than one optimized route. The AirwayAffinity property tells
        /// if the route generation should have a peference for using airway ('S') or navaids ('C') when
        /// the optimized route is calculated. 
        /// AirwayAffinity must be between -1 and +1.
        /// If AirwayAffinity is less than 0, a route using navaids will be prefered
        /// If AirwayAffinity is larger than 0, a route using airways will be prefered
        /// Default is 0 - no preference given.
        /// </summary>
        public double AirwayAffinity { get; set; }

        /// <summary>
        /// If UseDirectOptimization is set, route generation will not use highways (airways)
        /// as a 'preference/aid' during route generation - the optimzed route route will be the
        /// shortest route possible.
        /// If UseDirectOptimization is not set, route generation will incorporate highways (airways)
        /// in route generation and may result in a longer optimized route if an airway exists between
        /// the two airports
        /// Default is false
        /// </summary>
        public bool UseDirectOptimization { get; set; }

        public bool MustUseOTS { get; set; }

        /// <summary>
        /// Returns current flight specification
        /// </summary>
        public IEFlightSpecification FlightSpecification { get { return FlightDataController?.FlightSpec; } }

        /// <summary>
        /// Builds the resolver on first use from a NavLookupService tied to the departure time and
        /// the user. While either is missing it returns null without caching, so a later call can
        /// still succeed. Once built, the same instance is kept even if DepartureTime changes
        /// afterwards.
        /// </summary>
        private ATCRouteResolverManager AtcRouteResolverManager
        {
            get
            {
                if (m_AtcRouteResolverManager == null)
                {
                    if (DepartureTime == DateTime.MinValue)
                    {
                        return null; //flight informatino not available
                    }

                    if (User == null)
                    {
                        return null; //flight informatino not available
                    }

                    IPPS8NavLookupService navLookupService = NavLookupService.Instance(DepartureTime, User);
                    m_AtcRouteResolverManager = new ATCRouteResolverManager(navLookupService);
                }
                return m_AtcRouteResolverManager;
            }
        }

        /// <summary>
        /// Forwarded to CompareRoutesAsync so that the comparison knows which leg the routes belong
        /// to. Derived classes override it.
        /// </summary>
        public virtual bool IsDestinationRoutes { get { return false; } }

        #endregion

        #region Public events

        public event RouteChangedHandler RouteChanged;

        #endregion

        #region public delegates

        public delegate void RoutesAvailableHandler(IEnumerable<EFlightRoute> routes);
        public delegate void RoutesUpdatedEventHandler(RouteFactory routeFactory);
        public delegate void UpdatingRoutesHandler(RouteTypeFlags routeTypeFlags);

        #endregion

        #region public events

        /// <summary>
        /// Assigning the same instance does nothing. Otherwise the old controller stops notifying
        /// this one, and initialiseData subscribes to the new controller and rebuilds the factory
        /// SID/STAR data.
        /// </summary>
        public CFlightDataController FlightDataController
        {
            get
            {
                return _flightDataController;
            }
            set
            {
                if (ReferenceEquals(_flightDataController, value)) return;
                _flightDataController?.Unsubscribe(this);
                _flightDataController = value;

                initialiseData();
            }
        }

        public event UpdatingRoutesHandler UpdatingRoutes;
        public event EventHandler RouteUpdateCompleted;
        public event EventHandler RouteRunwaysChanged;


        #region public events

        public event RoutesAvailableHandler RoutesAvailable;
        #endregion //Events

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        #endregion

        #region Constructor

        /// <summary>
        /// Leaves RouteTypeFlags at None, so the parameterless ForceRouteRefresh returns at once.
        /// No controller is attached and m_settings stays null until the other constructor path is
        /// used.
        /// </summary>
        public CRouteDataController(IUser user) : base(user, false, true)
        {
            RouteTypeFlags = RouteTypeFlags.None;
        }

        /// <summary>
        /// The settings and controller are stored first because InitializeRouteTypeFlags and
        /// initialiseData read them. An existing selected route with ATC text is then validated,
        /// and it is queued for comparison only when it passes navigation validation.
        /// </summary>
        public CRouteDataController(IUser user, CFlightDataController flightDataController, FeaturesSettings settings)
            : base(user, false, true)
        {
            m_settings = settings;
            _flightDataController = flightDataController;
            _allowRouteRetrieval = flightDataController?.FlightSpec?.WasUploadedToCrewbriefing == false;

            InitializeRouteTypeFlags(settings);

            initialiseData();

            // SelectedRoute and the other abstract members run here through the derived overrides
            // before the derived constructor body has executed. They may only use state that is
            // already available at that point.
            if (SelectedRoute != null && !string.IsNullOrEmpty(SelectedRoute.ATCRoute))
            {
                ValidateRoute(SelectedRoute);
                if (SelectedRoute.ValidationState.IsNAVValid == true)
                {
                    CompareSingleRoute(SelectedRoute);
                }
            }
        }

        #endregion

        #region Route specification handling

        /// <summary>
        /// Gets the index of the initial tab to use for the procedure dialog (default: 0)
        /// </summary>
        public virtual int GetDefaultProcedureTabIndex()
        {
            // Derived controllers override this to open the procedure dialog on a different tab.
            return 0;
        }

        /// <summary>
        /// Disables use of STARs on VFR FPLs
        /// </summary>
        public void RemoveInappropriateSidStarForRoute(IEFlightRoute flightRoute)
        {
            // Acts only on EFlightRoute instances that have flight rules. A "Y" route loses its
            // STAR and a "Z" route loses its SID. Both are recorded with an AtcRoute procedure
            // source. The route's ATC items are updated as well only when the spec is an
            // EFlightSpecification.
            EFlightRoute route = flightRoute as EFlightRoute;
            if (route == null || route.FlightRules == null)
            {
                return;
            }

            if (route.FlightRules.ShortName == "Y")
            {
                route.SetSTARWithSource(null, new SidStarSource(ProcedureSourceType.AtcRoute));
                if (FlightSpecification is EFlightSpecification)
                {
                    FlightRouteController.UpdateATCRouteItemsWithArrivalProcedure(route, null, new SidStarSource(ProcedureSourceType.AtcRoute));
                }
            }

            if (route.FlightRules.ShortName == "Z")
            {
                route.SetSIDWithSource(null, new SidStarSource(ProcedureSourceType.AtcRoute));
                if (FlightSpecification is EFlightSpecification)
                {
                    FlightRouteController.UpdateATCRouteItemsWithDepartureProcedure(route, null, new SidStarSource(ProcedureSourceType.AtcRoute));
                }
            }
        }

        #endregion

        #region route generation handling

        /// <summary>
        /// Default set used by the parameterless ForceRouteRefresh. It is also the set handed to
        /// every factory's GenerateRoutes, even when a refresh selected the factories with a
        /// narrower set.
        /// </summary>
        public RouteTypeFlags RouteTypeFlags { get; set; }

        public bool ShowAllRouteTypes
        {
            get
            {
                return FlightDataController.ShowAllRouteTypes;
            }
        }
        #endregion

        #region vertical profile optimization
        public event EventHandler VerticalProfileOptimizationStarted;
        public event EventHandler VerticalProfileOptimizationEnded;
        public event EventHandler VerticalProfileOptimizationFailed;
        #endregion
        
        /// <summary>
        /// Starts with StandardRoute and DirectRoute. Disabling automatic company routes removes
        /// StandardRoute, and disabling automatic route service routes removes DirectRoute. With
        /// both disabled the flags end up None and automatic refreshes become no-ops.
        /// </summary>
        private void InitializeRouteTypeFlags(FeaturesSettings settings)
        {
            RouteTypeFlags = RouteTypeFlags.StandardRoute | RouteTypeFlags.DirectRoute;
            if (!settings.AutomaticLoadingOfCompanyRoutesBool)
            {
                RouteTypeFlags &= ~RouteTypeFlags.StandardRoute;
            }
            if (!settings.AutomaticLoadingOfRouteServiceRoutesBool)
            {
                RouteTypeFlags &= ~RouteTypeFlags.DirectRoute;
            }
        }

        public void OnUpdatingRoutes(RouteFactory routeFactory)
        {
        }

        /// <summary>
        /// Order matters here. The routes are published first, RouteUpdateCompleted is raised only
        /// once no factory is still generating, and comparison is then queued if it is enabled. The
        /// enable flag is read from the user's current configuration rather than from m_settings.
        /// </summary>
        public void OnRoutesUpdated(RouteFactory routeFactory)
        {
            if (routeFactory == null)
            {
                return;
            }

            // Pass new routes to FlightDataController - this will validate the route, and if the route is good, a
            // RouteChangeEvent will be raised, calling controller.SetAndValidateRoute, which will update UI if the
            // active route needs to be updated. If there is no active route, or the active route is invalid for e.g 
            // current destination, the new route will be set as the active route.
            RaiseRoutesAvailable(routeFactory.GetRoutes());

            bool shouldRaiseUpdateEvent = false;
            lock (_shouldRaiseUpdateLock)
            {
                // Several factories can finish independently. Checking all of them means listeners
                // get a completion signal only after the last factory is done.
                shouldRaiseUpdateEvent = !IsRouteGenerationInProgress();
            }

            if (shouldRaiseUpdateEvent)
            {
                RouteUpdateCompleted?.Invoke(this, EventArgs.Empty);
            }

            if (ConfigurationHelper.GetConfiguration(User).Features.EnableAutomaticRouteCompareCalculationsBool &&
                routeFactory.GetRoutes().Count > 0)
            {
                var routes = routeFactory.GetRoutes();
                FlightDataController.CompareRoutesAsync(routes, IsDestinationRoutes);
            }
        }

        /// <summary>
        /// Queues a comparison for the single new route, but the guard tests the whole factory list
        /// for being non-empty and uses m_settings. The route is then published wrapped in a
        /// one-element list.
        /// </summary>
        public void OnRouteAdded(RouteFactory routeFactory, EFlightRoute route)
        {
            if (routeFactory == null)
            {
                return;
            }

            if (m_settings.EnableAutomaticRouteCompareCalculationsBool && routeFactory.GetRoutes().Count > 0)
            {
                var routes = new List<EFlightRoute> { route };
                FlightDataController.CompareRoutesAsync(routes, IsDestinationRoutes);
            }

            RaiseRoutesAvailable(route);
        }

        /// <summary>
        /// Same completion rule as OnRoutesUpdated, for factories that finish without delivering a
        /// route batch.
        /// </summary>
        public void OnRouteGenerationCompleted(RouteFactory routeFactory)
        {
            if (routeFactory == null)
            {
                return;
            }

            bool shouldRaiseUpdateEvent = false;
            lock (_shouldRaiseUpdateLock)
            {
                shouldRaiseUpdateEvent = !IsRouteGenerationInProgress();
            }

            if (shouldRaiseUpdateEvent)
            {
                RouteUpdateCompleted?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Uses a fresh generator that is never stored in m_RouteFactories, so its work does not
        /// affect IsRouteGenerationInProgress or the completion events.
        /// </summary>
        public void StartFastRouting()
        {
            FastroutingGenerator fastRoutingGenerator = new FastroutingGenerator(this);
            fastRoutingGenerator.GenerateRoutes(RouteTypeFlags.None);
        }

        /// <summary>
        /// True while any registered factory reports generation in progress. Returns false before
        /// the factories exist and after Dispose.
        /// </summary>
        public bool IsRouteGenerationInProgress()
        {
            if (m_RouteFactories == null)
            {
                return false;
            }
            var inProgress = m_RouteFactories.Any(rf => rf.IsRouteGenerationInProgress);
            return inProgress;
        }
        #region custom routes
        /// <summary>
        /// Starts from an empty route built with this controller's flight rules and current flight
        /// level, then wraps it as a custom route.
        /// </summary>
        public ECustomFlightRoute CreateCustomRoute()
        {
            var newRoute = FlightRouteController.CreateFlightRoute(this.GetFlightRules());
            newRoute.FlightLevel = Flightlevel;

            return CreateCustomRoute(newRoute);
        }
        
        /// <summary>
        /// Copies the flight level and distance from the source route into the new custom route and
        /// marks it with the custom route source.
        /// </summary>
        public ECustomFlightRoute CreateCustomRoute(EFlightRoute route)
        {
            ECustomFlightRoute customRoute = FlightRouteController.CreateCustomFlightRoute(route, true);
            customRoute.FlightLevel = route.FlightLevel;
            customRoute.RouteDistance = route.RouteDistance;
            customRoute.RouteSource = CreateCustomRouteSource();

            return customRoute;
        }

        /// <summary>
        /// Sets the custom source again so that routes not built by CreateCustomRoute are marked
        /// too. A comparison is queued only when ATC text is present, and the route is always
        /// published.
        /// </summary>
        public void AddCustomRoute(ECustomFlightRoute customRoute)
        {
            customRoute.RouteSource = CreateCustomRouteSource();
            if (!string.IsNullOrWhiteSpace(customRoute.ATCRoute))
            {
                CompareSingleRoute(customRoute);
            }
            RaiseRoutesAvailable(customRoute);
        }

        /// <summary>
        /// Does not build anything. It compares the given PDP route when it has ATC text and
        /// publishes it, in the same way as AddCustomRoute.
        /// </summary>
        public void CreatePDPRoute(EPDPRoute pdpRoute)
        {
            if (!string.IsNullOrWhiteSpace(pdpRoute.ATCRoute))
            {
                CompareSingleRoute(pdpRoute);
            }

            RaiseRoutesAvailable(pdpRoute);
        }
        #endregion // custom routes

        /// <summary>
        /// Raises the RouteChanged event.
        /// </summary>
        /// <param name="route">The new route</param>
        public void RaiseRouteChangedEvent(EFlightRoute route, SpecificRouteType routeType)
        {
            RouteChanged?.Invoke(this, new RouteChangedEventArgs(route, routeType));
        }

        #region public methods

        /// <summary>
        /// Returns false with "Unknown error" when either airport or the resolver is missing. The
        /// resolver is missing while the departure time or the user is unset. When a result comes
        /// back, its resolved route and FIR list are stored on the route even if the result reports
        /// an error. Exceptions are logged and rethrown.
        /// </summary>
        public bool IsAtcRouteValid(EFlightRoute route, string atcRoute, out string atcRouteError)
        {
            if (DepartureAirport == null || DestinationAirport == null || AtcRouteResolverManager == null)
            {
                atcRouteError = "Unknown error";
                return false;
            }

            IATCRouteResolverResult atcRouteResolverResult = null;

            try
            {
                atcRouteResolverResult = AtcRouteResolverManager.ResolveAtcRoute(DepartureAirport.Identifier, DestinationAirport.Identifier, atcRoute, route.FlightLevel);

                atcRouteError = string.Empty;
                if (atcRouteResolverResult != null)
                {
                    // A null resolver error becomes an empty string, so the out value is never
                    // null on this path.
                    atcRouteError = atcRouteResolverResult.ATCRouteError ?? string.Empty;

                    var firList = AtcRouteResolverManager.GetFirListFromResolvedRoute(DepartureTime, atcRouteResolverResult);
                    route.SetResolvedAtcRoute(atcRouteResolverResult.ResolvedRoute, firList);
                }
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(CRouteDataController)).Debug($"An error occurred during the ResolveAtcRoute process: {ex}", ex);
                throw;
            }

            // Valid only when a result exists, ResolveSuccess is true and no error text was
            // reported.
            return atcRouteResolverResult != null && atcRouteResolverResult.ResolveSuccess && string.IsNullOrEmpty(atcRouteResolverResult.ATCRouteError);
        }

        /// <summary>
        /// Unlike IsAtcRouteValid, this never lets a resolver exception escape and never changes a
        /// route. Failures come back as a result with ResolveSuccess false and the error text set.
        /// </summary>
        public IATCRouteResolverResult ParseAtcRoute(string atcRoute, int flightLevel)
        {
            IATCRouteResolverResult result = new ATCRouteResolverResult();
            if (DepartureAirport == null || DestinationAirport == null || AtcRouteResolverManager == null)
            {
                result.ResolveError = "Unknown error";
                result.ResolveSuccess = false;
                return result;
            }

            try
            {
                result = AtcRouteResolverManager.ResolveAtcRoute(DepartureAirport.Identifier, DestinationAirport.Identifier, atcRoute, flightLevel);
            }
            catch (Exception ex)
            {
                // The assignment inside try never happened, so this writes the error onto the
                // default result created above.
                result.ResolveError = $"An error occurred during the ResolveAtcRoute process: {ex.ToString()}";
                ASLogManager.Instance.GetLogger(typeof(CRouteDataController)).Debug(result.ResolveError);
                result.ResolveSuccess = false;
            }

            return result;
        }

        /// <summary>
        /// Returns an empty list for a missing resolved route instead of asking the resolver.
        /// </summary>
        private IEnumerable<EAirspace> GetFirListFromResolvedRoute(DateTime departureTime, ResolvedATCRoute resolvedAtcRoute)
        {
            var firList = new List<EAirspace>();

            if (resolvedAtcRoute == null)
            {
                return firList;
            }

            firList = AtcRouteResolverManager.GetFirListFromResolvedRoute(departureTime, resolvedAtcRoute).ToList();
            return firList;
        }

        /// <summary>
        /// Fills a route's SID, STAR and approach from ATC text in stages. First the controller
        /// does the normal update. Direct legs at either end then strip the procedures. Missing SID
        /// or STAR are taken from a forced-named scratch clone, possibly re-picking the runway.
        /// Finally an approach is searched with relaxed rules when there is still no STAR or
        /// approach.
        /// </summary>
        public void UpdateATCRouteItems(EFlightRoute flightRoute, string atcRoute, bool keepAnyExistingSidstar, bool resetRunways = false)
        {
            flightRoute.OriginalAtcRoute = atcRoute;

            string depRwy = string.Empty;
            string destRwy = string.Empty;
            // With resetRunways set, both runway identifiers stay empty, so the SID/STAR
            // calculation is not tied to the runways currently chosen.
            if (!resetRunways)
            {
                depRwy = DepartureRunway == null? string.Empty : DepartureRunway.Identifier;
                destRwy = DestinationRunway == null? string.Empty : DestinationRunway.Identifier;
            }
            var specification = FlightSpecification.GetSidStarCalculationSpecification(depRwy, destRwy);
            // These two feature switches only seed the specification. The approach fallback at the
            // end overrides both to true.
            specification.ShouldAddApproachEnrouteTransitionsToSTARList = ConfigurationHelper.GetConfiguration(FlightSpecification.User).Features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
            specification.ShouldAlwaysConnectApproachesToStars = ConfigurationHelper.GetConfiguration(FlightSpecification.User).Features.ShouldAlwaysConnectApproachesToStarsBool;
            
            FlightRouteController.UpdateATCRouteItems(flightRoute, atcRoute, specification, keepAnyExistingSidstar);

            bool startsWithDirectLeg = FlightRouteHelperLocator.Helper.DoesAtcRouteStartWithDirectLeg(atcRoute);
            bool endsWithDirectLeg = FlightRouteHelperLocator.Helper.DoesAtcRouteEndWithDirectLeg(atcRoute);

            // A route whose text starts with a direct leg keeps no SID, and the later recovery
            // steps skip the SID as well.
            if (startsWithDirectLeg)
            {
                flightRoute.RemoveSid(null);
            }

            // A direct leg at the end removes the STAR and the approach, and the recovery steps
            // skip them too.
            if (endsWithDirectLeg)
            {
                flightRoute.RemoveStar(null);
                flightRoute.Approach = null;
            }

            if (flightRoute.SID == null || flightRoute.STAR == null)
            {
                if (specification != null)
                {
                    specification.ForceUseNamedSid = true;
                    specification.ForceUseNamedStar = true;
                }

                // The clone is only a scratch route. Pieces of it are copied onto flightRoute, and
                // flightRoute itself is not replaced.
                var customCloneOfFlightRoute = FlightRouteController.CreateCustomFlightRoute(flightRoute, atcRoute, false, specification);
                

                // missing/Stand Alone Sid/Star
                if (flightRoute.SID == null && customCloneOfFlightRoute.SID != null && !startsWithDirectLeg)
                {
                    // Contains is a plain substring test. With text such as "XYZ1A XYZ UL1" and a
                    // clone SID "XYZ1A", the SID is accepted. It is also accepted whenever the
                    // controller finds no SID in the text at all.
                    if (atcRoute.Contains(customCloneOfFlightRoute.SID.Identifier) || !FlightRouteController.DoesATCRouteContainSID(atcRoute, DepartureAirport, DestinationAirport))
                    {
                        //Normal case, known SID or an atn route whose sid is not distinguish from normal (e.g. WL3800). 
                        //Known SIDs have priority over atn routes with non distinguishable sids
                        flightRoute.SetSID(customCloneOfFlightRoute.SID, flightRoute.SidSource);
                    }
                    else
                    {
                        // if the identified SID not is explicitely set in the ATC route and there for is just a suggested the SID rwy might be a better fit to the rest of the route
                        specification = FlightDataController.FlightSpec.GetSidStarCalculationSpecification(null, specification.DestinationRunwayIdentifier);

                        // GetSidStarCalculationSpecification returns a new specification, so the
                        // forced-named flags have to be set again.
                        if (specification != null) // switch back
                        {
                            specification.ForceUseNamedSid = true;
                            specification.ForceUseNamedStar = true;
                        }

                        customCloneOfFlightRoute = FlightRouteController.CreateCustomFlightRoute(flightRoute, atcRoute, false, specification);
                        ISidStarWrapper recreatedSid = customCloneOfFlightRoute.SID;
                        if (recreatedSid != null && atcRoute.Contains(recreatedSid.Identifier))
                        {
                            // The recreated SID is kept only if its identifier appears in the
                            // text. If its runway differs from the specification's, the flight
                            // spec's departure runway for this route type is switched to match.
                            // This changes state outside the route.
                            if (specification.DepartureRunwayIdentifier != recreatedSid.RunwayIdentifier)
                            {
                                ERunway runway = FlightRouteExtensionMethods.GetRunway(FlightDataController.FlightSpec, DepartureAirport, recreatedSid.RunwayIdentifier);
                                FlightRouteExtensionMethods.SetDepartureRunway(FlightDataController.FlightSpec, flightRoute.SpecificRuteType, runway);
                            }
                            flightRoute.SetSID(customCloneOfFlightRoute.SID, flightRoute.SidSource);
                        }
                    }
                }

                // Mirrors the SID handling. In the normal case the clone's approach is copied
                // together with its STAR.
                if (flightRoute.STAR == null && customCloneOfFlightRoute.STAR != null && !endsWithDirectLeg)
                {
                    if (atcRoute.Contains(customCloneOfFlightRoute.STAR.Identifier) || !FlightRouteController.DoesATCRouteContainSTAR(atcRoute, DepartureAirport, DestinationAirport))
                    {
                        //Normal case, known STAR or an atn route whose star is not distinguish from normal (e.g. WL3800). 
                        //Known STARs have priority over atn routes with non distinguishable stars
                        flightRoute.SetSTAR(customCloneOfFlightRoute.STAR, flightRoute.StarSource);
                        flightRoute.Approach = customCloneOfFlightRoute.Approach;
                    }
                    else
                    {
                        // if the identified STAR is not explicitely set in the ATC route and there for is just a suggested the STAR rwy might be a better fit to the rest of the route
                        specification = FlightDataController.FlightSpec.GetSidStarCalculationSpecification(specification.DepartureRunwayIdentifier, null);

                        if (specification != null) // switch back
                        {
                            specification.ForceUseNamedSid = true;
                            specification.ForceUseNamedStar = true;
                        }

                        customCloneOfFlightRoute = FlightRouteController.CreateCustomFlightRoute(flightRoute, atcRoute, false, specification);
                        ISidStarWrapper recreatedStar = customCloneOfFlightRoute.STAR;
                        if (recreatedStar != null && atcRoute.Contains(recreatedStar.Identifier))
                        {
                            if (specification.DestinationRunwayIdentifier != recreatedStar.RunwayIdentifier)
                            {
                                ERunway runwayInfo = FlightRouteExtensionMethods.GetRunway(FlightDataController.FlightSpec, DestinationAirport, recreatedStar.RunwayIdentifier);
                                FlightRouteExtensionMethods.SetDestinationRunway(FlightDataController.FlightSpec, flightRoute.SpecificRuteType, runwayInfo);
                            }
                            // Only the STAR is copied in this branch, and the route's approach
                            // stays as it was.
                            flightRoute.SetSTAR(customCloneOfFlightRoute.STAR, flightRoute.StarSource);
                        }
                    }
                }
            }

            // Runs only when neither a STAR nor an approach was found and the route does not end
            // with a direct leg.
            if (flightRoute.STAR == null && flightRoute.Approach == null && !endsWithDirectLeg)
            {
                // Drops the forced-named rules and allows enroute transitions and approach-to-STAR
                // connections, so that an approach can still be found from the text.
                if (specification != null) // Force check for approaches when DSTAR/STAR-list had no items
                {
                    specification.ForceUseNamedSid = false;
                    specification.ForceUseNamedStar = false;
                    specification.ShouldAddApproachEnrouteTransitionsToSTARList = true;
                    specification.ShouldAlwaysConnectApproachesToStars = true;
                }

                ECustomFlightRoute customRoute = FlightRouteController.CreateCustomFlightRoute(flightRoute, atcRoute, false, specification);
                // Only the approach is taken from this clone. A STAR it may have found is ignored.
                if (customRoute.Approach != null)
                {
                    flightRoute.Approach = customRoute.Approach;
                }
            }
        }
        #endregion

        private ERouteSource CreateCustomRouteSource()
        {
            return ERouteSource.CustomRouteSource;
        }

        /// <summary>
        /// Resets both validation results to unknown and notifies listeners before validating, so
        /// that a pending state is visible. Navigation validation runs first and NM validation
        /// second. PDP controllers skip NM validation, which leaves its result null with an empty
        /// message.
        /// </summary>
        public void ValidateRoute(EFlightRoute route)
        {
            if (route == null)
            {
                return;
            }

            route.ValidationState.SetStates(
                null, null, string.Empty, string.Empty);
            route.OnValidationStateChanged();

            CRouteDataControllerValidationResult navResult = ValidateRouteNav(route);

            bool? nmIsValid = null;
            string nmValidationMessage = string.Empty;
            if (!(this is CPDPRouteDataController))
            {
                CRouteDataControllerValidationResult nmResult = ValidateRouteNM(route);

                nmIsValid = nmResult.IsValid;
                nmValidationMessage = nmResult.ValidationMessage;
            }
            route.ValidationState.SetStates(navResult.IsValid, nmIsValid, navResult.ValidationMessage, nmValidationMessage);
            route.OnValidationStateChanged();
        }

        /// <summary>
        /// Hands the route to a RouteValidationWorker. Any threading is up to that worker.
        /// </summary>
        public void ValidateRouteAsync(EFlightRoute route)
        {
            RouteValidationWorker worker = new RouteValidationWorker(this, route);
            worker.Validateroute();
        }

        /// <summary>
        /// Each guard returns false with a message. A null validity means NM validation does not
        /// apply. The ATC text goes through pseudo-waypoint replacement, formatting by flight
        /// rules, speed insertion and the F999 substitutions before MNMFlightValidationManager sees
        /// it.
        /// </summary>
        private CRouteDataControllerValidationResult ValidateRouteNM(EFlightRoute route)
        {
            if (route == null)
            {
                return new CRouteDataControllerValidationResult(false, "Route is not set (null)");
            }

            if (route.ValidationState == null)
            {
                route.ValidationState = new ERouteValidationState();
            }

            // The applicability flag is stored on the route even when the answer is no, so the UI
            // can show that NM validation does not apply.
            route.ValidationState.IsSubjectToNMValidation = IsRouteSubjectToNMValidation(route);
            if (!route.ValidationState.IsSubjectToNMValidation)
            {
                return new CRouteDataControllerValidationResult(null, "Route is not subject to NM Validation");
            }

            IEFlightSpecification flightSpec = FlightSpecification;
            if (flightSpec == null)
            {
                return new CRouteDataControllerValidationResult(false, "Flight specification is not set (null)");
            }

            // Get ATC route
            string atcRoute = MNMFlightValidationManager.Instance().GetATCRoute(flightSpec, route, flightSpec.UseSpecifiedATCRoutingForFiling);
            if (string.IsNullOrEmpty(atcRoute))
            {
                return new CRouteDataControllerValidationResult(false, "ATC route is not set (null or empty)");
            }

            // Replace pseudo waypoints in atcRoute, for example NAT track markers (starting with BP**). These must be replaced with A-A points before performing validation.
            atcRoute = this.GetNavDataHelperInstance()?.ReplacePseudoWaypoints(atcRoute) ?? atcRoute;

            if (flightSpec.User == null)
            {
                return new CRouteDataControllerValidationResult(false, "FlightSpec.User is not set (null)");
            }
            if (flightSpec.Aircraft == null)
            {
                return new CRouteDataControllerValidationResult(false, "FlightSpec.Aircraft is not set (null)");
            }
            if (flightSpec.Flightlevel <= 0)
            {
                return new CRouteDataControllerValidationResult(false, "FlightSpec.Flightlevel is not set (<=0)");
            }

            bool shouldZZZZBeUsedAsDepartureAirportDesignator = false;
            bool shouldZZZZBeUsedAsDestinationAirportDesignator = false;

            // The ZZZZ designator flags are passed only for destination controllers. All other
            // legs send false for both.
            if (this is CDestinationRouteDataController)
            {
                shouldZZZZBeUsedAsDepartureAirportDesignator = flightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator;
                shouldZZZZBeUsedAsDestinationAirportDesignator = flightSpec.ShouldZZZZBeUsedAsDestinationAirportDesignator;
            }

            atcRoute = route.FlightRules.FormatATCRoute(atcRoute);

            // Inserts a speed before every level token that matches, using the aircraft's cruise
            // speed at the route's level.
            atcRoute = AdjustSpeedInAtcRoute(atcRoute, route.FlightLevel, flightSpec.Aircraft);

            // Order matters here. "/F999" becomes "/N0400F400" first, and any "F999" still left
            // becomes "F400". Tokens already rewritten by AdjustSpeedInAtcRoute no longer contain
            // "/F999" and only get the second replacement. For example "Z/N0450F999" becomes
            // "Z/N0450F400".
            atcRoute = atcRoute.Replace("/F999", "/N0400F400");
            atcRoute = atcRoute.Replace("F999", "F400");

            // if route distance has been calculated, use this in MNM otherwise it is calculated in MNM
            ASLength routeDistance = this.GetRouteDistance(route);

            var result = MNMFlightValidationManager.Instance().ValidateFlight(
                flightSpec,
                route.FlightLevel,
                DepartureAirport,
                DestinationAirport,
                DepartureTime,
                atcRoute,
                flightSpec.ATCItem18.ToString(),
                routeDistance,
                route.RouteTime,
                route.FlightRules,
                shouldZZZZBeUsedAsDepartureAirportDesignator,
                shouldZZZZBeUsedAsDestinationAirportDesignator);

            if (result == null)
            {
                return new CRouteDataControllerValidationResult(false, "Empty result (null) returned from MNMFlightValidationManager.ValidateFlight");
            }

            // Checked again because NM errors are written onto the route's state. A new state
            // object is created if the state is missing.
            if (route.ValidationState == null)
            {
                route.ValidationState = new ERouteValidationState();
            }
            route.ValidationState.NMValidationErrors = result.NMValidationErrors;
            route.ValidationState.NMInputErrors = result.NMInputErrors;

            return new CRouteDataControllerValidationResult(result.IsNMValid, result.NMValidationError);
        }

        /// <summary>
        /// Null when the spec is not an EFlightSpecification or has no NAV data. Callers then keep
        /// the text unchanged.
        /// </summary>
        private NAVDataHelper GetNavDataHelperInstance()
        {
            EFlightSpecification flightSpec = FlightSpecification as EFlightSpecification;
            if (flightSpec == null || flightSpec.NAVData == null)
            {
                return null;
            }

            NAVDataHelper helper = NAVDataHelper.Instance(flightSpec.NAVData);
            return helper;
        }

        /// <summary>
        /// Uses the stored distance unless it is zero. In that case the last resolved point's
        /// accumulated distance is read as nautical miles, so a last point at 512 gives 512 NM.
        /// With no resolved points the zero distance is returned.
        /// </summary>
        private ASLength GetRouteDistance(EFlightRoute route)
        {
            if (route == null)
            {
                return ASLength.Zero;
            }

            if (route.RouteDistance.IsZero() && route.ResolvedAtcRoute != null && route.ResolvedAtcRoute.Route != null && route.ResolvedAtcRoute.Route.Any() )
            {
                ASLength routeDist = ASLength.Create(new NauticalMile(), route.ResolvedAtcRoute.Route.Last().Distance_accumulated);
                return routeDist;
            }
            return route.RouteDistance;
        }

        /// <summary>
        /// The pattern needs a word character, "/", F or S, three or four digits and a whitespace
        /// character, so a token at the very end of the string is not matched. With cruise speed
        /// 450, "XYZ/F350 " becomes "XYZ/N0450F350  ". An S token gets a K speed converted from
        /// nautical miles to kilometres instead.
        /// </summary>
        private static string AdjustSpeedInAtcRoute(string atcRoute, int flightLevel, IEAircraft aircraft)
        {
            MatchCollection matches = Regex.Matches(atcRoute, @"(\d|\w)\/(F|S)\d{3,4}\s");
            if (matches.Count > 0)
            {
                int cruiseSpeed = aircraft.GetCruiseSpeed(flightLevel);

                foreach (Match match in matches)
                {
                    string nAsString = @"N" + cruiseSpeed.ToString(CultureInfo.InvariantCulture).PadLeft(4, '0');

                    // Position 2 of the match is the character after "/", so F keeps the N (knots)
                    // prefix and S switches to a K value.
                    if (match.Value.Substring(2, 1) == "S")
                    {
                        int kmS = (int)Math.Round(ASLength.Create(new NauticalMile(), cruiseSpeed).In(new Kilometer(), -1), 0);
                        nAsString = @"K" + kmS.ToString(CultureInfo.InvariantCulture).PadLeft(4, '0');
                    }

                    // Replace changes every copy of the matched text at once. A token that appears
                    // twice is therefore rewritten once, and the second iteration finds nothing
                    // left to replace.
                    string replacement = match.Value.Substring(0, 2) + nAsString + match.Value.Substring(2) + " ";
                    atcRoute = atcRoute.Replace(match.Value, replacement);
                }
            }

            return atcRoute;
        }

        /// <summary>
        /// Uses the controller's Flightlevel rather than the route's own level, and the departure
        /// time from the flight spec. Any exception, including a route with missing airports, is
        /// logged and reported, and a null (unknown) validity is returned instead of being thrown.
        /// </summary>
        private CRouteDataControllerValidationResult ValidateRouteNav(EFlightRoute route)
        {
            try
            {
                string flightlevel = Flightlevel.ToString(CultureInfo.InvariantCulture);
                string destAirport = route.DestinationAirport.Airport.Identifier;
                string depAirport = route.DepartureAirport.Airport.Identifier;
                string atcRoute = route.ATCRoute;

                DateTime departureTime = FlightDataController.FlightSpec.DepartureTime;
                RouteValidator routeValidator = new RouteValidator(FlightDataController.DepartureTime, User);
                IValidationResult validationResult = routeValidator.ValidateRoute(departureTime, User, flightlevel, depAirport, destAirport, atcRoute, true);

                return new CRouteDataControllerValidationResult(validationResult.IsValid, validationResult.ValidationError);
            }
            catch (Exception ee)
            {
                ASLogManager.Instance.GetLogger(typeof(CRouteDataController)).CriticalError("Route validation error", ee);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "An error occurred during route validation", FlightDataController?.FlightSpec?.UniqueId);
                return new CRouteDataControllerValidationResult(null, "Route validation error");
            }
        }

        /// <summary>
        /// Validates the spec's own route and returns its points without the departure and
        /// destination airports at the ends. Points [ADEP, A, B, ADES] give [A, B]. An invalid
        /// route or one without points gives an empty list.
        /// </summary>
        public static List<IERoutePoint> GenerateRoutePoints(EFlightSpecification flightSpec)
        {
            var routePoints = new List<IERoutePoint>();
            EFlightRoute route = flightSpec.FlightRoute;
            string flightlevel = flightSpec.Flightlevel.ToString(CultureInfo.InvariantCulture);
            string destAirport = route.DestinationAirport.Airport.Identifier;
            string depAirport = route.DepartureAirport.Airport.Identifier;
            string atcRoute = route.ATCRoute;

            DateTime departureTime = flightSpec.DepartureTime;
            IUser user = flightSpec.User;
            RouteValidator routeValidator = new RouteValidator(departureTime, user);
            IValidationResult validationResult = routeValidator.ValidateRoute(departureTime, user, flightlevel, depAirport, destAirport, atcRoute, true);
            // IsValid must be exactly true and the point list must be non-null and non-empty.
            // Otherwise the empty list is returned.
            if (validationResult?.IsValid != true || !validationResult.IsValid.Value || validationResult.Points == null || !validationResult.Points.Any())
            {
                return routePoints;
            }
            routePoints = validationResult.Points.ToList();
            if (routePoints.Any() && routePoints.First().PointId == flightSpec.DepartureAirport.Identifier)
            {
                routePoints.RemoveAt(0);
            }
            if (routePoints.Any() && routePoints.Last().PointId == flightSpec.DestinationAirport.Identifier)
            {
                routePoints.RemoveAt(routePoints.Count - 1);
            }

            return routePoints;
        }

        /// <summary>
        /// Returns null when fast routing produced no route. Otherwise the edited route is
        /// validated, and it is compared only when navigation validation passes, as in the
        /// constructor.
        /// </summary>
        public EFlightRoute EditRouteInFastrouting(EFlightRoute route)
        {
            var fastroutingGenerator = new FastroutingGenerator(this);

            var updatedRoute = fastroutingGenerator.EditRouteInFastRouting(this.FlightDataController.FlightSpec, route);

            if (updatedRoute == null)
            {
                return null;
            }

            this.ValidateRoute(updatedRoute);
            if (updatedRoute.ValidationState.IsNAVValid == true)
            {
                this.CompareSingleRoute(updatedRoute);
            }

            return updatedRoute;
        }

        /// <summary>
        /// The airports are passed through an `as EAirport` cast, so an airport of another type
        /// arrives as null.
        /// </summary>
        public virtual void VisualizeRoute(EFlightRoute route)
        {
            FastRoutingHelper.Instance().VisualizeRouteInFastRouting(
                User, route.DepartureAirport.Airport as EAirport, route.DestinationAirport.Airport as EAirport, Flightlevel,
                DepartureTime, FlightDataController.Aircraft, route.ATCRoute, FlightDataController.FlightSpec.FlightRules);
        }

        #region ObserverPattern

        /// <summary>
        /// Executes actions prior to inializing data - typically used for inheriting classes to do their own initialization
        /// </summary>
        protected override void BeforeInitialization()
        {
        }

        /// <summary>
        /// Called from the constructor and from the FlightDataController setter. It clears the
        /// re-entrancy flag, subscribes to the three flight events, then creates the factories or
        /// refreshes their SID/STAR data.
        /// </summary>
        protected override bool initialiseData()
        {
            if (_flightDataController != null)
            {
                // Set properties to known state
                m_IsUpdating = false;

                _flightDataController.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent);
                _flightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent);
                _flightDataController.Subscribe(this, CFlightDataController.InitializeFlightlevelEvent);
            }

            CreateRouteFactories();  // must be recreated if any of the input data used for creating the route is changed

            return true;
        }

        /// <summary>
        /// Re-entrancy flag for Update. It is checked before the lock is taken, so a notification
        /// raised while an update is running is dropped with false rather than queued.
        /// </summary>
        private bool m_IsUpdating = false;
        /// <summary>
        /// Flight level stored at the last retrieval. It is compared by the level rule in
        /// HasValuesChanged.
        /// </summary>
        private int m_OldFlightLevel;

        /// <summary>
        /// Observer callback. Only notifications from the attached flight data controller are acted
        /// on, and any exception is logged and reported as false. For spec changes, flight level
        /// initialisation and the first flight log change, it refreshes routes when the inputs
        /// moved, signals runway changes and rechecks the flight rules.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            if (m_IsUpdating)
            {
                return false;
            }

            try
            {
                lock (_updateLock)
                {
                    // Set property to prevent retrieving routes until last retrieval is done.
                    m_IsUpdating = true;

                    // A change of selected route switches vertical profile optimization off. This
                    // check runs for every source, before the source is tested.
                    if (!ReferenceEquals(_lastRoute, SelectedRoute))
                    {
                        if (FlightDataController.VerticalProfileOptimizationEnabled)
                        {
                            // disable VPO when current route is changed
                            FlightDataController.VerticalProfileOptimizationEnabled = false;
                        }
                    }

                    if (ReferenceEquals(source, _flightDataController)) // was from flightdatacontroller
                    {
                        // Spec changes always qualify. Flight level initialisation qualifies once
                        // the initial level is set. Flight log changes qualify only until routes
                        // have been retrieved once.
                        if (raisedEvent.Name == CFlightDataController.FlightSpecificationChangedEvent.Name
                            || (raisedEvent.Name == CFlightDataController.InitializeFlightlevelEvent.Name && FlightDataController.HasInitialFlightLevelBeenSet)
                            || (raisedEvent.Name == CFlightDataController.FlightLogChangedEvent.Name && !_hasRetrievedRoutes)
                            )
                        {
                            var flightSpec = FlightDataController.FlightSpec;

                            if (DepartureAirport != null && DestinationAirport != null)
                            {
                                // Reclearance flights go ahead only once an in-flight decision
                                // point is chosen, and PDP planning flights never refresh here.
                                if (!flightSpec.IsReclearenceFlight || flightSpec.ReclearanceInFlightSelectedDecisionPoint != null)
                                {
                                    if (!flightSpec.IsPDPPlanningFlight)
                                    {
                                        // The refresh needs a flight log to exist. SetNewValues
                                        // runs after it so that the snapshot holds the values that
                                        // were actually used.
                                        if (HasValuesChanged() || !_hasRetrievedRoutes)
                                        {
                                            if (FlightDataController?.FlightLog != null)
                                            {
                                                this.ForceRouteRefresh();
                                                SetNewValues();
                                            }
                                        }

                                        // SetNewValues also stores the runways. After a refresh
                                        // this check therefore finds nothing, and
                                        // RouteRunwaysChanged is raised only when runways changed
                                        // without a full refresh.
                                        if (HasRunwaysChanged())
                                        {
                                            DoRunwayChangedRoutesUpdate();
                                        }
                                    }
                                }
                            }

                            // Runs for every qualifying event, even when the airports are missing
                            // or the flight type skipped the refresh.
                            ValidateFlightRules();
                        }

                        // Every flight log change revalidates the selected route, including
                        // changes after routes were first retrieved.
                        if (raisedEvent.Name == CFlightDataController.FlightLogChangedEvent.Name)
                        {
                            ValidateRoute(this.SelectedRoute);
                        }
                    }

                    _lastRoute = this.SelectedRoute;
                    return true;
                }
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(CRouteDataController)).CriticalError(ex.Message, ex);
                return false;
            }
            finally
            {
                m_IsUpdating = false;
            }
        }

        /// <summary>
        /// An IFR route containing a VFR change, or a VFR route containing an IFR change, is
        /// flagged with the matching message. A valid result clears the leg's navigation flag and
        /// an invalid one sets it.
        /// </summary>
        private void ValidateFlightRules()
        {
            EFlightRoute selectedRoute = SelectedRoute;

            if (selectedRoute == null)
            {
                return;
            }

            string errorMessage = string.Empty;
            bool routeValid = true;

            if (selectedRoute.FlightRules is EInstrumentalFlightRules && selectedRoute.DoesRouteContainVFRChange())
            {
                routeValid = false;
                errorMessage = TextResources.ERROR_IFR_FLIGHT_WITH_VFR_ROUTE_PART;
            }

            if (selectedRoute.FlightRules is EVisualFlightRules && selectedRoute.DoesRouteContainIFRChange())
            {
                routeValid = false;
                errorMessage = TextResources.ERROR_VFR_FLIGHT_WITH_IFR_ROUTE_PART;
            }

            if (routeValid)
            {
                FlightDataController.ClearSpecificRouteNavValidationState(GetSpecificRouteType());
                return;
            }

            ASLogManager.Instance.GetLogger(typeof(CRouteDataController)).FatalErrorFormat(errorMessage);
            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, errorMessage, FlightSpecification?.UniqueId);
            FlightDataController.SetSpecificRouteNavValidationState(GetSpecificRouteType());
        }

        #endregion ObserverPattern

        /// <summary>
        /// Only raises RouteRunwaysChanged. Any regeneration is left to the listeners.
        /// </summary>
        public void DoRunwayChangedRoutesUpdate()
        {
            RouteRunwaysChanged?.Invoke(this, EventArgs.Empty);
        }

        #region private methods

        private void RaiseUpdatingRoutes(RouteTypeFlags routeTypeFlags)
        {
           UpdatingRoutes?.Invoke(routeTypeFlags);
        }

        private void RefreshRoutes(RouteTypeFlags routeTypeFlags)
        {
            lock (_mRefreshLock)
            {
                StartRouteRefresh(routeTypeFlags);
            }
        }

        /// <summary>
        /// The factory list is reused. The company, route service, CFMU and auto-route fetchers are
        /// only added when the list is empty, and every factory then gets fresh SID/STAR availability.
        /// </summary>
        private void CreateRouteFactories()
        {
            try
            {
                if (m_RouteFactories == null)
                {
                    m_RouteFactories = new List<RouteFactory>();
                }

                // RIF flights: no need for fastrouting or companyroutes, only cfmuroutes
                if (FlightSpecification != null && FlightSpecification.IsReclearenceFlight && this is CDestinationRouteDataController)
                {
                    var rifRouteGenerator = new RIFRouteGenerator(this);
                    m_RouteFactories.Add(rifRouteGenerator); // A Route Factory for cfmu-routes is displayed as 'Continous Downlink Route (CFMU)'
                    return;
                }

                if (m_RouteFactories.Count == 0)
                {
                    CompanyRouteFetcher customRoutesFactory = new CompanyRouteFetcher(this, m_settings.MaxNumberOfCompanyRoutes);
                    m_RouteFactories.Add(customRoutesFactory);

                    ContinuousRouteFetcher routeServiceRoutesFactory = new ContinuousRouteFetcher(this, m_settings.MaxNumberOfRouteServiceRoutes);
                    m_RouteFactories.Add(routeServiceRoutesFactory);

                    // Asked for only when the route types include theirs (FlightPlanning's route views add them)
                    m_RouteFactories.Add(new CFMURouteFetcher(this));
                    m_RouteFactories.Add(new AutoRouteFetcher(this));
                }

                // Computed once, and the same list instance is shared by every factory.
                var availableSIDSTARs = FlightDataController.GetSIDSTARAvailability(FlightSpecification as EFlightSpecification).ToList();

                foreach (RouteFactory routeFactory in m_RouteFactories)
                {
                    routeFactory.SidStarAvailabilities = availableSIDSTARs;
                }
            }
            catch (Exception ex)
            {
                // Logged and rethrown, so a failure reaches the constructor or the
                // FlightDataController setter.
                ASLogManager.Instance.GetLogger(typeof(CRouteDataController)).Debug("Error creating RouteFactories" + Environment.NewLine + ex.ToString());
                throw;
            }
        }

        /// <summary>
        /// HasFlag is true when every bit of the factory's flag is in the requested set. It is
        /// always true for a factory flag with no bits set.
        /// </summary>
        private void ClearRouteFactories(RouteTypeFlags routeTypeFlags)
        {
            if (m_RouteFactories == null)
            {
                throw new ApplicationException("RouteFactories not initialized");
            }

            foreach (var routeFactory in m_RouteFactories)
            {
                if (routeTypeFlags.HasFlag(routeFactory.RouteTypeFlag))
                {
                    routeFactory.ClearRoutes();
                }
            }
        }

        /// <summary>
        /// Recomputes SID/STAR availability before generating. Factories are selected by the
        /// argument, but all of them receive the RouteTypeFlags property.
        /// </summary>
        private void UpdateRouteFactories(RouteTypeFlags routeTypeFlags)
        {
            if (m_RouteFactories == null)
            {
                throw new ApplicationException("RouteFactories not initialized");
            }

            var availableSidStars = FlightDataController.GetSIDSTARAvailability(FlightSpecification as EFlightSpecification).ToList();

            foreach (var routeFactory in m_RouteFactories)
            {
                if (routeTypeFlags.HasFlag(routeFactory.RouteTypeFlag))
                {
                    routeFactory.SidStarAvailabilities = availableSidStars;
                    routeFactory.GenerateRoutes(RouteTypeFlags);
                }
            }
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }

        #endregion

        #region public methods

        private void RaiseRoutesAvailable(IEnumerable<EFlightRoute> routes)
        {
            RoutesAvailable?.Invoke(routes);
        }

        public void RaiseRoutesAvailable(EFlightRoute route)
        {
            RaiseRoutesAvailable(new List<EFlightRoute> { route });
        }

        /// <summary>
        /// Deletes current retrieved routeFactories and generates new ones.
        /// Should be used when current active flight spec (user input in main view) changes.
        /// Default execution option is 'RouteTypeFlags.All' (generated by routing databases and internally generated).
        /// - Route generation will be performed if 'allowRouteRetrieval' is true.
        /// </summary>
        /// <param name="overwriteAllowRouteRetrieval">If true, 'allowRouteRetrieval' will be set to true.</param>
        public void ForceRouteRefresh(bool overwriteAllowRouteRetrieval = false)
        {
            // The override stays in effect for the rest of the controller's life, so later
            // automatic refreshes are allowed too.
            if (overwriteAllowRouteRetrieval)
            {
                _allowRouteRetrieval = true;
            }
            // Even with retrieval allowed, a controller whose flags are None does nothing.
            // UpdatingRoutes is raised before the refresh so listeners can show that routes are
            // pending.
            if (RouteTypeFlags == RouteTypeFlags.None || !_allowRouteRetrieval)
            {
                return;
            }

            RaiseUpdatingRoutes(RouteTypeFlags);
            RefreshRoutes(RouteTypeFlags);
        }

        /// <summary>
        /// Deletes current retrieved routeFactories and generates new ones.
        /// Used when user triggers route refresh.
        /// </summary>
        public void ForceRouteRefresh(RouteTypeFlags routeTypeFlags)
        {
            // Unlike the other overload, this does not check RouteTypeFlags for None, because the
            // caller names the factories to refresh.
            if (!_allowRouteRetrieval)
            {
                return;
            }

            RaiseUpdatingRoutes(routeTypeFlags);
            RefreshRoutes(routeTypeFlags);
        }

        public IEnumerable<ManualRouteInvocationItem> GetManualRouteInvocationItems()
        {
            // The delegate captures the factory and reads RouteTypeFlags when it is invoked, not
            // when the item is built.
            var items = m_ManualRouteFactory.Select(x =>
                new ManualRouteInvocationItem()
                {
                    Description = x.FactoryDescription,
                    InvocationDelegate = () => { x.GenerateRoutes(RouteTypeFlags); }
                });

            return items;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Clearing always happens. Regeneration needs both airports and a positive level, so a
        /// refresh with missing inputs leaves the selected factories empty.
        /// </summary>
        private void StartRouteRefresh(RouteTypeFlags routeTypeFlags)
        {
            ClearRouteFactories(routeTypeFlags);

            if (DepartureAirport != null && DestinationAirport != null && Flightlevel > 0)
            {
                UpdateRouteFactories(routeTypeFlags);
            }
        }

        /// <summary>
        /// Returns true on the first input that differs from the snapshot. The level counts only
        /// when it goes from zero to positive, or from above 450 to 450 or below. So 350 to 370 is
        /// false, 470 to 430 is true and 430 to 470 is false. Alternate legs skip the initial
        /// flight level requirement.
        /// </summary>
        private bool HasValuesChanged()
        {
            bool returnValue = false;

            if (FlightDataController.FlightSpec != null)
            {
                if (FlightDataController.HasInitialFlightLevelBeenSet || WhereDoTheRoutesGoTo.Equals("Alternate1") || WhereDoTheRoutesGoTo.Equals("Alternate2") || FlightDataController.FlightSpec.IsLocalFlight) // is this even used for the DestinationRouteDataController?
                {
                    if (FlightDataController.HasInitialCalculationFinished || FlightDataController.FlightSpec.IsLocalFlight)
                    {
                        if (DepartureAirport != null && DestinationAirport != null && FlightDataController.Aircraft != null && Flightlevel > 0)
                        {
                            if (FlightDataController.FlightSpec.Aircraft != null && FlightDataController.FlightSpec.Aircraft.Name != m_OldAircraft)
                            {
                                return true;
                            }

                            if (DepartureAirport != null && DepartureAirport.Identifier != m_OldADEP)
                            {
                                return true;
                            }

                            if (DestinationAirport != null && DestinationAirport.Identifier != m_OldDEST)
                            {
                                return true;
                            }

                            if (DepartureTime != m_OldDepartureTime)
                            {
                                return true;
                            }

                            if ((m_OldFlightLevel == 0 && Flightlevel > 0) || (m_OldFlightLevel > 450 && Flightlevel <= 450 ))
	                        {
                                return true;
	                        }
                        }
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Uses the same readiness gating as HasValuesChanged, without the alternate-leg exception.
        /// A null runway never counts as a change.
        /// </summary>
        private bool HasRunwaysChanged()
        {
            bool returnValue = false;

            if (FlightDataController.FlightSpec != null)
            {
                if (FlightDataController.HasInitialFlightLevelBeenSet || FlightDataController.FlightSpec.IsLocalFlight) // is this even used for the DestinationRouteDataController?
                {
                    if (FlightDataController.HasInitialCalculationFinished || FlightDataController.FlightSpec.IsLocalFlight)
                    {
                        if (DepartureAirport != null && DestinationAirport != null && FlightDataController.Aircraft != null && Flightlevel > 0)
                        {
                            if (DepartureRunway != null && DepartureRunway.Identifier != m_OldADEPRunway)
                            {
                                return true;
                            }

                            if (DestinationRunway != null && DestinationRunway.Identifier != m_OldDESTRunway)
                            {
                                return true;
                            }
                        }
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Only non-null values overwrite the snapshot, so a cleared runway or airport keeps its
        /// old identifier. _hasRetrievedRoutes is set even when there is no spec.
        /// </summary>
        private void SetNewValues()
        {
            if (FlightDataController.FlightSpec != null)
            {
                if (FlightDataController.FlightSpec.Aircraft != null)
                {
                    m_OldAircraft = FlightDataController.FlightSpec.Aircraft.Name;
                }

                if (DepartureAirport != null)
                {
                    m_OldADEP = DepartureAirport.Identifier;
                }

                if (DepartureRunway != null)
                {
                    m_OldADEPRunway = DepartureRunway.Identifier;
                }

                if (DestinationAirport != null)
                {
                    m_OldDEST = DestinationAirport.Identifier;
                }

                if (DestinationRunway != null)
                {
                    m_OldDESTRunway = DestinationRunway.Identifier;
                }

                m_OldDepartureTime = DepartureTime;
                m_OldFlightLevel = Flightlevel;
            }

            _hasRetrievedRoutes = true;
        }

        #endregion
        /// <summary>
        /// Wraps the route in a one-element list. The comparison is queued on the controller field
        /// directly.
        /// </summary>
        public void CompareSingleRoute(EFlightRoute customRoute)
        {
            
            var customRoutes = new List<EFlightRoute> { customRoute };
            _flightDataController.CompareRoutesAsync(customRoutes, IsDestinationRoutes);
        }

        /// <summary>
        /// The type tests are separate ifs, so an exception matching more than one type is reported
        /// once for each match. Unmatched types, and severities other than Info or Critical,
        /// produce no message.
        /// </summary>
        public void OnRouteGenerationException(RouteFactory sender, Exception ex)
        {
            if (ex is ASInvalidFastRoutingRouteException)
            {
                string logMessage = "Route generated by fastrouting was not valid. Route could not be imported";
                ASLogManager.Instance.GetLogger(GetType()).CriticalError(logMessage, ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, logMessage, FlightDataController?.FlightSpec?.UniqueId);
            }

            if (ex is AsCompanyRouteException)
            {
                string logMessage = "An error occurred while trying to load company routes";
                ASLogManager.Instance.GetLogger(GetType()).CriticalError(logMessage, ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, logMessage, FlightDataController?.FlightSpec?.UniqueId);
            }

            if (ex is ASCFMUValidationException)
            {
                string logMessage = "CFMU routes could not be retrieved due to an IFPS input validation error: " + ex.Message;
                ASLogManager.Instance.GetLogger(GetType()).CriticalError(logMessage, ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, logMessage, FlightDataController?.FlightSpec?.UniqueId);
            }

            if (ex is CFMURouteGenerationException)
            {
                string logMessage = "An error occurred while fetching CFMU routes";
                ASLogManager.Instance.GetLogger(GetType()).CriticalError(logMessage, ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, logMessage, FlightDataController?.FlightSpec?.UniqueId);
            }

            if (ex is ASRouteGenerationException)
            {
                ASRouteGenerationException routeGenerationException = ex as ASRouteGenerationException;

                if (routeGenerationException.SeverityLevel == SeverityLevel.Info)
                {
                    ASLogManager.Instance.GetLogger(GetType()).Info(routeGenerationException.Message, ex);
                    // Info-level messages are sent without the flight's unique id.
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Info, routeGenerationException.Message);
                }
                else if (routeGenerationException.SeverityLevel == SeverityLevel.Critical)
                {
                    ASLogManager.Instance.GetLogger(GetType()).CriticalError(routeGenerationException.Message, ex);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, routeGenerationException.Message, FlightDataController?.FlightSpec?.UniqueId);
                }
            }
        }

        /// <summary>
        /// Saves under the SpaceAppsClient access type, while single-route saves use
        /// PlanningClient. Errors are logged and shown as a warning, never thrown.
        /// </summary>
        public void SaveAsDefaultRoutes(IEnumerable<EFlightRoute> routes)
        {
            try
            {
                CompanyRoutesEditorManager.SaveRoutes(User, CompanyRoutesEditorProgramAccessTypes.SpaceAppsClient, routes);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(CRouteDataController)).Warning("Error while trying to save default routes", ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "Unregonized error during route save!", FlightDataController?.FlightSpec?.UniqueId);
            }
        }

        /// <summary>
        /// Saves a single route without route type and remarks
        /// </summary>
        /// <param name="route"></param>
        public void SaveRoute(EFlightRoute route)
        {
            try
            {
                // A variant is requested only when the city pair already has a stored route. Type
                // and remarks are always saved empty.
                string routeVariant = "";
                string routeType = "";
                string routRemarks = "";
                if (DoesCityPairRouteExist(route))
                {
                    routeVariant = GetNextRouteVariant(route);
                }

                SaveRouteWithTypeAndVariant(route, routeType, routeVariant, routRemarks);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(CRouteDataController)).Warning("Error while trying to save route", ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "Unrecognized error during route save!", FlightDataController?.FlightSpec?.UniqueId);
            }
            
        }

        public void SaveRouteWithTypeAndVariant(EFlightRoute route, string routeType, string routeVariant, string routeRemarks, string SIDIdent = "", string STARIdent="")
        {
            try
            {
                string saveMessage = "Route saved";
                bool saveWithType = false;

                // Builds the user message step by step. Type "A" and variant "2" give "Route saved
                // with route type A and route variant 2. Please open stored route editor to fill
                // in additional parameters".
                if (!string.IsNullOrEmpty(routeVariant) || !string.IsNullOrEmpty(routeType))
                {
                    saveMessage = "Route saved with";
                    if (!string.IsNullOrEmpty(routeType))
                    {
                        string routTypeInUse = " route type " + routeType;
                        saveMessage = saveMessage + routTypeInUse;
                        saveWithType = true;
                    }
                    if (!string.IsNullOrEmpty(routeVariant))
                    {
                        if (saveWithType == true)
                        {
                            saveMessage = saveMessage + " and";
                        }
                        string routVariantInUse = " route variant " + routeVariant;
                        saveMessage = saveMessage + routVariantInUse;
                    }
                }

                // Store the route
                saveMessage = saveMessage + ". Please open stored route editor to fill in additional parameters";
                // The info message is sent only when SaveRoute returns true. A false return shows
                // nothing.
                if (CompanyRoutesEditorManager.SaveRoute(User, CompanyRoutesEditorProgramAccessTypes.PlanningClient, route, routeType, routeVariant, routeRemarks, SIDIdent, STARIdent, Guid.Empty.ToString()))
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Info, saveMessage);
            }
            catch (Exception ex)
            {
                // Specific marker texts in the exception message select which warning is shown.
                // Every failure is logged afterwards, whichever warning was shown.
                if (ex.Message.Contains("(C10E353E-4FBD-4273-897A-B636BAEC9915)"))
                {
                    string logErorMessage = "Error replacing existing route";

                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, logErorMessage, FlightDataController?.FlightSpec?.UniqueId);
                }
                else
                if (ex.Message.Contains("(C10E353E-4FBD-4273-897A-B636BAEC9916)"))
                {
                    string logErorMessage = "Invalid route variant " + (string.IsNullOrEmpty(routeVariant) ? "?" : routeVariant) + " - Max length 1 char and only 0-9 or A-Z";
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, logErorMessage, FlightDataController?.FlightSpec?.UniqueId);
                }
                else
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "Unregonized error during route save!", FlightDataController?.FlightSpec?.UniqueId);
                }

                ASLogManager.Instance.GetLogger(typeof(CRouteDataController)).Warning("Error while trying to save route", ex);
            }
        }

        public bool DoesCityPairRouteExist(EFlightRoute route)
        {
            // Looks up the user's company route repository and asks by departure and destination
            // identifiers.
            var repo = CompanyRoutesEditorManager.Instance.GetCompanyRouteRepository(User);
            return repo.DoesCityPairRouteExist(route.DepartureAirport.Airport.Identifier, route.DestinationAirport.Airport.Identifier);
        }

        public string GetNextRouteVariant(EFlightRoute route)
        {
            var repo = CompanyRoutesEditorManager.Instance.GetCompanyRouteRepository(User);
            return repo.GetNextRouteVariant(route.DepartureAirport.Airport.Identifier, route.DestinationAirport.Airport.Identifier);
        }

        /// <summary>
        /// Determines if a route is subject to NM validation, i.e. if it passes a EUROCONTROL FIR
        /// or departs from or arrives at a EUROCONTROL airport.
        /// </summary>
        /// <param name="route">The route to check</param>
        /// <returns>True if the route is subject to NM validation</returns>
        public bool IsRouteSubjectToNMValidation(EFlightRoute route)
        {
            if (route == null)
            {
                return false;
            }

            // Reads the flight rules and reclearance flag from the flight spec, not from the
            // route. FIRs are checked before the two airports, and the first EUROCONTROL FIR ends
            // the search.
            if (FlightDataController.FlightSpec.FlightRules.ShortName.Equals("V"))
            {
                return false;
            }

            if (FlightDataController.FlightSpec.IsReclearenceFlight) // should RIF routes be NM validated?
            {
                return false;
            }

            if (route.DepartureAirport == null || route.DestinationAirport == null)
            {
                return false;
            }
            
            if (route.FIRList != null && route.FIRList.Any())
            {
                foreach (var f in route.FIRList)
                {
                    // is EU-Fir
                    if (f.IsEUROCONTROLFir())
                    {
                        return true;
                    }
                }
            }

            // List is EU-Airport
            if (new List<string> { route.DepartureAirport.Airport.Identifier, route.DestinationAirport.Airport.Identifier }.IsAnyEUROCONTROLAirport())
            {
                return true;
            }

            return false;
        }

        #region dispose object
        /// <summary>
        /// Stops notifications and drops the lists. Afterwards IsRouteGenerationInProgress reports
        /// false and a refresh that reaches ClearRouteFactories throws ApplicationException.
        /// </summary>
        public void Dispose()
        {
            _flightDataController?.Unsubscribe(this);

            m_RouteFactories = null;
            m_ManualRouteFactory = null;
            _lastRoute = null;
        }
        #endregion

        public bool DoesATCRouteContainSID(string atcRoute)
        {
            // Returns false when the spec is not an EFlightSpecification or no flight route
            // controller is available.
            if (!(FlightSpecification is EFlightSpecification) || FlightRouteController == null)
            {
                return false;
            }
            return FlightRouteController.DoesATCRouteContainSID(atcRoute, DepartureAirport, DestinationAirport);
        }

        public bool DoesATCRouteContainSTAR(string atcRoute)
        {
            if (!(FlightSpecification is EFlightSpecification) || FlightRouteController == null)
            {
                return false;
            }
            return FlightRouteController.DoesATCRouteContainSTAR(atcRoute, DepartureAirport, DestinationAirport);
        }
        /// <summary>
        /// Explicit interface member that exposes the base class user through
        /// ICRouteDataController.
        /// </summary>
        IUser ICRouteDataController.User => base.User;
    }
}
