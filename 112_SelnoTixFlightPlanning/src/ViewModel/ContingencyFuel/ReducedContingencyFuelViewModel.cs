/*
 * Edits the reduced contingency fuel settings of a flight specification: the RCF airport, the
 * decision point waypoint, the ATC route to that airport, an alternate airport with its own route,
 * and an embedded enroute alternate sub-model. InitializeValues either copies the stored values
 * from FlightSpec or derives defaults from the flight log's navigation events. Route setters
 * re-resolve their text through ATCRouteResolverManager, update the warning properties and raise
 * ValuesChanged. ApplyContingencyFuel writes everything back to FlightSpec, HaveAnyValuesChanged
 * compares the edited values against it, and ShouldATCRouteBeResolved keeps last-seen values so
 * that warnings are only refreshed when an input has changed.
 */
using System;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.FlightDataController.ReducedContingencyFuel;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.UIUtilities.Route;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASUnits.Length;
using ASInterfaces.UserInterfaces;
using EAirport = SelnoTix.NavigationDatabase.Entity.EAirport;
using EAirspace = SelnoTix.NavigationDatabase.Entity.EAirspace;
using IAirport = SelnoTix.NavigationDatabase.Interfaces.IAirport;

namespace SelnoTix.FlightPlanning.ViewModel.ContingencyFuel
{
    public class ReducedContingencyFuelViewModel : SpecificContingencyFuelTypeViewModelBase
    {
        /// <summary>
        /// The default decision point is the last candidate waypoint whose share of the total
        /// distance does not exceed this fraction. For a 400 NM flight, a waypoint at 300 NM gives
        /// a ratio of 0.75, which is not greater than the fraction, so it can still be chosen. A
        /// waypoint at 320 NM gives 0.8 and ends the search.
        /// </summary>
        private const double RCF_DECISION_POINT_FRACTION = 0.75;
        /// <summary>
        /// Waypoints whose names start with this prefix are never offered as decision points. The
        /// default choice, RCFDecisionPoints and DecisionPoints all apply the same filter.
        /// </summary>
        private const string RCF_FUELCHECK_WAYPOINT_NAME = "Fuel Check";
        /// <summary>
        /// Raised by every route, airport, decision point and ERA setter, and also forwarded from
        /// the enroute alternate sub-model.
        /// </summary>
        public event EventHandler ValuesChanged;

        /// <summary>
        /// InitializeValues runs before the ERA sub-model exists. Its RaiseAllPropertyChanged call
        /// reaches the sub-model through a null-conditional, so this order does not throw. The
        /// sub-model is then created, subscribed to and told whether an ERA airport is required;
        /// that flag is null when RcfSettings is missing.
        /// </summary>
        public ReducedContingencyFuelViewModel(FuelViewModel fuelViewModel) : base(fuelViewModel)
        {
            InitializeValues();
            EnrouteAlternateContingencyFuelViewModel = new EnrouteAlternateContingencyFuelViewModel(fuelViewModel, true);
            EnrouteAlternateContingencyFuelViewModel.ValuesChanged += EnrouteAlternateContingencyFuelViewModel_ValuesChanged;
            EnrouteAlternateContingencyFuelViewModel.SetIsAirportRequired(this.FlightSpec?.RcfSettings?.IsERAAirportRequired);
            // The sub-model loads its own values only when ERA is selected. Otherwise that happens
            // later, when IsERASelected is set to true.
            if(this.IsERASelected)
            {
                EnrouteAlternateContingencyFuelViewModel.InitializeValues();
            }
        }

        /// <summary>
        /// Forwards sub-model edits so that listeners on this model also see changes to the enroute
        /// alternate.
        /// </summary>
        private void EnrouteAlternateContingencyFuelViewModel_ValuesChanged(object sender, EventArgs e)
        {
            RaiseValuesChanged();
        }

        public EnrouteAlternateContingencyFuelViewModel EnrouteAlternateContingencyFuelViewModel { get; set; }

        public CFlightDataController DataController => FlightDataController;

        /// <summary>
        /// Reports false while the sub-model has not been created.
        /// </summary>
        public override bool IsERAAvailable => EnrouteAlternateContingencyFuelViewModel != null 
                                               && EnrouteAlternateContingencyFuelViewModel.IsERAAvailable;

        private bool m_ShowInvalidATCRouteWarning;
        private string m_ATCRoute;

        /// <summary>
        /// Sets the refresh flag so that the next read of Airports, through AirportCollection,
        /// reloads the list with the current search text. The alternate list is rebuilt on every
        /// read anyway, and the ERA sub-model refreshes its own lists.
        /// </summary>
        public override void RaiseAirportSearchPropertyChanged()
        {
            ForceAirportsRefresh = true;
            RaisePropertyChanged(() => AirportSearchText);
            RaisePropertyChanged(() => AirportCollection);

            RaisePropertyChanged(() => AlternateAirportSearchText);
            RaisePropertyChanged(() => AlternateAirports);

            this.EnrouteAlternateContingencyFuelViewModel?.RaiseAirportSearchPropertyChanged();
        }

        /// <summary>
        /// Each of the two calls re-resolves only if ShouldATCRouteBeResolved reports that an input
        /// changed since its last call. The RCF route is checked first, and that order matters for
        /// the shared decision point memory.
        /// </summary>
        public void UpdateInvalidRouteWarnings()
        {
            UpdateInvalidATCRouteWarning();
            UpdateInvalidALTATCRouteWarning();
        }

        /// <summary>
        /// Does nothing without a flight specification. When no RCF airport is stored, it derives
        /// defaults; otherwise it reloads the stored values.
        /// </summary>
        public override void InitializeValues()
        {
            if (FlightSpec == null)
            {
                return;
            }

            if (ShouldInitializeDefaultValues())
            {
                InitializeDefaultValues();
            }
            else
            {
                // Airport and DecisionPoint are assigned before ATCRoute because the ATCRoute
                // setter resolves the route immediately, from the departure airport to Airport, at
                // the flight level for DecisionPoint. For the same reason AlternateAirport is
                // assigned before ALTATCRoute.
                Airport = FlightSpec?.RCFAirport as EAirport;
                DecisionPoint = FlightSpec?.RCFWaypoint;
                ATCRoute = FlightSpec?.RCFRoute?.ATCRoute;
                AlternateAirport = FlightSpec?.RCFAlternate as EAirport;
                ALTATCRoute = FlightSpec?.RCFALTRoute?.ATCRoute;
                RaiseAllPropertyChanged();
            }
        }

        /// <summary>
        /// Returns true only when a flight specification exists but has no RCF airport stored yet.
        /// </summary>
        private bool ShouldInitializeDefaultValues()
        {
            if (FlightSpec == null)
            {
                return false;
            }

            if (FlightSpec.RCFAirport == null)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Needs at least two navigation events; with fewer, all values are left untouched. The
        /// airport is the first entry in the RCF airport list that has Valid selectability, or null
        /// if none does.
        /// </summary>
        private void InitializeDefaultValues()
        {
            if (FlightLog == null ||
                FlightLog.NavEvents == null ||
                FlightLog.NavEvents.Count() <= 1)
            {
                return;
            }

            this.Airport = (EAirport)GetFirstValidRCFAirport();

            // The accumulated distance of the last navigation event is used as the total route
            // length for the ratio test below.
            double totalDistance = FlightLog.NavEvents.Last().AccumulatedDistance.In<NauticalMile>();
            EFlightNavEvent decisionPointNavEvent = null;
            // The loop overwrites decisionPointNavEvent on each candidate and stops at the first
            // candidate whose ratio exceeds the fraction. The waypoint remembered is the one just
            // before that candidate.
            foreach (IEFlightNavEvent navEvent in FlightLog.NavEvents.Where(n => n.NAVPosition != null && n.NAVPosition.WayPoint != null &&
                                                                                 !n.NAVPosition.WayPoint.Name.StartsWith(RCF_FUELCHECK_WAYPOINT_NAME)))
            {
                if (navEvent.AccumulatedDistance.In<NauticalMile>() / totalDistance > RCF_DECISION_POINT_FRACTION)
                {
                    break;
                }

                decisionPointNavEvent = (EFlightNavEvent)navEvent;
            }

            // If the very first candidate already exceeds the fraction, no event is remembered and
            // DecisionPoint keeps its previous value.
            if (decisionPointNavEvent != null)
            {
                this.DecisionPoint = decisionPointNavEvent.NAVPosition.WayPoint.Id;
            }

            // The ATCRoute setter checks the default route text for warnings. The overload called
            // next resolves it again and stores the resolved route and FIR list on this route
            // object.
            ERCFRoute route = FlightSpec.CreateDefaultRCFRoute(Airport, null);
            this.ATCRoute = route.ATCRoute;
            ResolveATCRoute(FlightSpec, route);

            RaiseAllPropertyChanged();
        }

        public Lazy<ObservableCollection<NewAirportDisplayItem>> AlternateAirportCollection { get; }

        public bool ShowInvalidATCRouteWarning
        {
            get { return m_ShowInvalidATCRouteWarning; }
            set { Set(() => ShowInvalidATCRouteWarning, ref m_ShowInvalidATCRouteWarning, value); }
        }

        /// <summary>
        /// There is no equality check, so every assignment, including the same text, re-resolves
        /// the route and raises ValuesChanged.
        /// </summary>
        public string ATCRoute
        {
            get { return m_ATCRoute; }
            set
            {
                m_ATCRoute = value;
                ResolveATCRoute(FlightSpec);
                RaiseValuesChanged();
                RaisePropertyChanged(nameof(ATCRoute));
            }
        }

        /// <summary>
        /// The getter builds a fresh display item from Airport on each read. The setter casts the
        /// display item to AirportValidator and takes its airport, so a null value clears Airport.
        /// </summary>
        public override NewAirportDisplayItem SelectedAirport
        {
            get
            {
                if (Airport == null)
                {
                    return null;
                }

                return FlightViewModel.ConvertSingleAirportToAirportDisplayItem(User, Airport, FlightDataController.Aircraft);
            }
            set
            {
                if (value != SelectedAirport)
                {
                    Airport = (EAirport) ((AirportValidator)value)?.Airport;
                }

                // ValuesChanged is raised even when the selection did not change.
                RaiseValuesChanged();
                RaisePropertyChanged(nameof(SelectedAirport));
            }
        }

        /// <summary>
        /// Each read returns a new Lazy that defers to Airports. The list itself is only reloaded
        /// when it is empty or a refresh has been forced.
        /// </summary>
        public override Lazy<ObservableCollection<NewAirportDisplayItem>> AirportCollection
        {
            get
            {
                return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => Airports);
            }
        }

        private bool m_ShouldIgnoreATCRouteValidation;

        public bool ShouldIgnoreATCRouteValidation
        {
            get { return m_ShouldIgnoreATCRouteValidation; }
            set
            {
                m_ShouldIgnoreATCRouteValidation = value;
                RaisePropertyChanged(nameof(ShouldIgnoreATCRouteValidation));
            }
        }

        private string m_ATCRouteWarning;

        public string ATCRouteWarning
        {
            get { return m_ATCRouteWarning; }
            set
            {
                m_ATCRouteWarning = value;
                RaisePropertyChanged(nameof(ATCRouteWarning));
            }
        }

        private string m_ALTATCRoute;

        public string ALTATCRoute
        {
            get { return m_ALTATCRoute; }
            set
            {
                m_ALTATCRoute = value;
                ResolveALTATCRoute(FlightSpec);
                RaiseValuesChanged();
                RaisePropertyChanged(nameof(ALTATCRoute));
            }
        }

        private bool m_ShowInvalidALTATCRouteWarning;

        public bool ShowInvalidALTATCRouteWarning
        {
            get { return m_ShowInvalidALTATCRouteWarning; }
            set
            {
                m_ShowInvalidALTATCRouteWarning = value;
                RaisePropertyChanged(nameof(ShowInvalidALTATCRouteWarning));
            }
        }

        private bool m_ShouldIgnoreALTATCRouteValidation;

        public bool ShouldIgnoreALTATCRouteValidation
        {
            get { return m_ShouldIgnoreALTATCRouteValidation; }
            set
            {
                m_ShouldIgnoreALTATCRouteValidation = value;
                RaisePropertyChanged(nameof(ShouldIgnoreALTATCRouteValidation));
            }
        }

        private string m_ALTATCRouteWarning;

        public string ALTATCRouteWarning
        {
            get { return m_ALTATCRouteWarning; }
            set
            {
                m_ALTATCRouteWarning = value;
                RaisePropertyChanged(nameof(ALTATCRouteWarning));
            }
        }

        private string m_DecisionPoint;

        /// <summary>
        /// Unchanged values are ignored. A new decision point changes the flight level used for
        /// resolution, but the route warning is only refreshed the next time ATCRoute is set or
        /// UpdateInvalidRouteWarnings runs.
        /// </summary>
        public string DecisionPoint
        {
            get { return m_DecisionPoint; }
            set
            {
                if (m_DecisionPoint == value)
                {
                    return;
                }

                m_DecisionPoint = value;
                RaiseValuesChanged();
                RaisePropertyChanged(nameof(DecisionPoint));
            }

        }

        private string m_AirportSearchText;
        /// <summary>
        /// A changed search text forces Airports to reload on its next read.
        /// </summary>
        public override string AirportSearchText
        {
            get { return m_AirportSearchText; }
            set
            {
                if (m_AirportSearchText == value)
                {
                    return;
                }

                m_AirportSearchText = value;
                ForceAirportsRefresh = true;
                RaisePropertyChanged(() => AirportCollection);
                RaisePropertyChanged(() => AirportSearchText);
            }
        }

        private SelnoTix.NavigationDatabase.Entity.EAirport m_AlternateAirport;
        /// <summary>
        /// Every assignment, including null, raises change notifications for all properties,
        /// including those of the ERA sub-model.
        /// </summary>
        protected SelnoTix.NavigationDatabase.Entity.EAirport AlternateAirport
        {
            get { return m_AlternateAirport; }
            set
            {
                m_AlternateAirport = value;
                RaiseAllPropertyChanged();
            }
        }

        /// <summary>
        /// The getter reads FlightSpec.User, so it expects a flight specification whenever an
        /// alternate is set.
        /// </summary>
        public NewAirportDisplayItem SelectedAlternateAirport
        {
            get
            {
                if (AlternateAirport != null)
                {
                    return FlightViewModel.ConvertSingleAirportToAirportDisplayItem(FlightSpec.User, AlternateAirport, FlightDataController.Aircraft);
                }
                else return null;
            }
            set
            {
                // Clearing an alternate that is already empty does nothing.
                if ((value == null) && (SelectedAlternateAirport == null))
                {
                    return;
                }

                // Choosing an alternate with the same identifier as the current one does nothing,
                // which keeps an edited ALTATCRoute.
                if ((value != null) &&
                    (SelectedAlternateAirport != null) &&
                    value.Airport.Identifier == SelectedAlternateAirport.Airport.Identifier)
                {
                    return;
                }

                // Clearing removes the alternate route as well. Choosing a new alternate resets
                // its route to the direct-route string. AlternateAirport is assigned first, so the
                // route resolves against the new alternate.
                if (value == null)
                {
                    AlternateAirport = null;
                    ALTATCRoute = null;
                }
                else
                {
                    AlternateAirport = (EAirport)value.Airport;
                    ALTATCRoute = EFlightRoute.DCTString;
                }

                RaiseValuesChanged();
                RaisePropertyChanged(nameof(SelectedAlternateAirport));
            }
        }

        /// <summary>
        /// The list is not cached: each Value read of each new Lazy queries the RCF alternates
        /// again with the current search text and Airport.
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> AlternateAirports
        {
            get
            {
                return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => GetAlternateAirports(AlternateAirportSearchText));
            }
        }

        string m_AlternateAirportSearchText = null;
        /// <summary>
        /// Notifies only on a real change, which also invalidates the alternate list shown to the
        /// user.
        /// </summary>
        public string AlternateAirportSearchText
        {
            get { return m_AlternateAirportSearchText; }
            set
            {
                if (value != m_AlternateAirportSearchText)
                {
                    m_AlternateAirportSearchText = value;
                    RaisePropertyChanged(() => AlternateAirportSearchText);
                    RaisePropertyChanged(() => AlternateAirports);
                }
            }
        }

        /// <summary>
        /// Set by search changes and refresh requests, and cleared by Airports after it reloads.
        /// </summary>
        bool ForceAirportsRefresh { get; set; }

        ObservableCollection<NewAirportDisplayItem> m_Airports = new ObservableCollection<NewAirportDisplayItem>();

        /// <summary>
        /// Reloads when the cached list is empty or a refresh was forced. An empty result is
        /// therefore queried again on every read. A null field is replaced with an empty list
        /// first, so it takes the reload path.
        /// </summary>
        ObservableCollection<NewAirportDisplayItem> Airports
        {
            get
            {
                if (m_Airports == null)
                {
                    m_Airports = new ObservableCollection<NewAirportDisplayItem>();
                }

                if (m_Airports.Count == 0 || ForceAirportsRefresh)
                {
                    m_Airports = GetRCFAirports(m_AirportSearchText);
                    ForceAirportsRefresh = false;
                }

                return m_Airports;
            }
        }

        /// <summary>
        /// Only acts when an airport is required. The reassignment goes through the SelectedAirport
        /// setter, so it also raises ValuesChanged.
        /// </summary>
        protected override void SetSelectedAirport()
        {
            if (FlightSpec == null)
            {
                return;
            }

            if (!IsAirportRequired)
            {
                return;
            }

            SelectedAirport = FlightViewModel.ConvertSingleAirportToAirportDisplayItem(User, Airport, FlightDataController.Aircraft);
        }

        /// <summary>
        /// Notifies every bindable value and then asks the ERA sub-model to do the same.
        /// </summary>
        public override void RaiseAllPropertyChanged()
        {
            RaisePropertyChanged(() => Airport);
            RaisePropertyChanged(() => SelectedAirport);
            RaisePropertyChanged(() => AirportCollection);
            RaisePropertyChanged(() => DecisionPoints);
            RaisePropertyChanged(() => DecisionPoint);
            RaisePropertyChanged(() => ATCRoute);

            RaisePropertyChanged(() => AlternateAirport);
            RaisePropertyChanged(() => SelectedAlternateAirport);
            RaisePropertyChanged(() => AlternateAirports);
            RaisePropertyChanged(() => ALTATCRoute);

            RaisePropertyChanged(() => IsERASelected);
            RaisePropertyChanged(() => IsERASelectedAndRequired);

            this.EnrouteAlternateContingencyFuelViewModel?.RaiseAllPropertyChanged();
        }

        /// <summary>
        /// Built fresh on each read from the same filtered navigation events as DecisionPoints,
        /// with each position turned into a route point. It is empty when there are fewer than two
        /// events.
        /// </summary>
        List<RoutePointViewItem> RCFDecisionPoints
        {
            get
            {
                List<RoutePointViewItem> retval = new List<RoutePointViewItem>();
                if (FlightLog == null ||
                    FlightLog.NavEvents == null ||
                    FlightLog.NavEvents.Count() <= 1)
                {
                    return retval;
                }

                FlightLog.NavEvents.Where(s => s != null &&
                                               s.NAVPosition != null &&
                                               s.NAVPosition.WayPoint != null &&
                                               !s.NAVPosition.WayPoint.Name.StartsWith(RCF_FUELCHECK_WAYPOINT_NAME)).Select(s => s.NAVPosition).ToList().
                    ForEach(p =>
                    {
                        retval.Add(new RoutePointViewItem(CreateRoutePoint(p.Position.Lat, p.Position.Lon, p.WayPoint.Id, p.WayPoint.Name)));
                    });

                return retval;
            }
        }

        /// <summary>
        /// Wraps the latitude and longitude in a spherical coordinate and then in a point, keeping
        /// the waypoint id as PointId and the name as Name.
        /// </summary>
        ERoutePoint CreateRoutePoint(double lat, double lon, string id, string name)
        {
            ERoutePoint p = new ERoutePoint() { Name = name, PointId = id };
            ASSphereCoord2D posAsASPos;
            posAsASPos = new ASSphereCoord2D(lat, lon);
            p.Position = new ASPoint(posAsASPos);
            return p;
        }

        /// <summary>
        /// Rebuilds the decision point list on each call, returns the first item whose Waypoint
        /// matches, and returns null when none does.
        /// </summary>
        public RoutePointViewItem GetRCFDecisionPoint(string routePointName)
        {
            foreach (RoutePointViewItem rpi in RCFDecisionPoints)
            {
                if (rpi.Waypoint == routePointName)
                {
                    return rpi;
                }
            }

            return null;
        }

        /// <summary>
        /// Returns the waypoint ids of the candidate decision points, in flight log order, as a new
        /// list on each read.
        /// </summary>
        public List<string> DecisionPoints
        {
            get
            {
                if (FlightLog == null ||
                    FlightLog.NavEvents == null ||
                    FlightLog.NavEvents.Count() <= 1)
                {
                    return new List<string>();
                }

                return FlightLog.NavEvents.Where(s => s != null &&
                                                      s.NAVPosition != null &&
                                                      s.NAVPosition.WayPoint != null &&
                                                      !s.NAVPosition.WayPoint.Name.StartsWith(RCF_FUELCHECK_WAYPOINT_NAME)).Select(s => s.NAVPosition.WayPoint.Id).ToList();
            }
        }

        protected ObservableCollection<NewAirportDisplayItem> GetRCFAirports(string searchString)
        {
            return GetRCFAirports(FlightDataController, searchString, ShouldIncludeBelowMinReqRwyLengthAirportsInList);

        }

        /// <summary>
        /// Returns an empty collection when the controller, its flight specification or its flight
        /// log is missing. Both handler queries skip runway-length filtering. The aircraft type's
        /// minimum runway length and the inclusion flag are instead passed to the display
        /// conversion, with the priority airports passed separately.
        /// </summary>
        public static ObservableCollection<NewAirportDisplayItem> GetRCFAirports(CFlightDataController flightDataController,  
                                                                                 string searchString, bool shouldIncludeBelowMinReqRwyLengthAirportsInList)
        {
            if (flightDataController == null || 
                flightDataController.FlightSpec == null ||
                flightDataController.FlightLog == null)
            {
                return new ObservableCollection<NewAirportDisplayItem>();
            }

            EFlightSpecification flightSpec = flightDataController.FlightSpec;
            IUser user = flightSpec.User;
            EFlightLog flightLog = flightDataController.FlightLog;

            RCFHandler rcfHandler = new RCFHandler(flightSpec, flightLog);
            List<IAirport> rcfAirports = rcfHandler.GetRCFAirports_NoRunwayLengthFilter(searchString).ToList();
            List<IAirport> rcfPriorityAirports = rcfHandler.GetPriorityAirports_NoRunwayLengthFilter(searchString).ToList();

            var minimumReqRunwayLength = FlightViewModel.GetMinimumRunwayLength(flightDataController?.Aircraft?.Type);

            return FlightViewModel.ConvertAirportListToAirportDisplayItems(user, rcfAirports, rcfPriorityAirports, null, minimumReqRunwayLength, shouldIncludeBelowMinReqRwyLengthAirportsInList);
        }

        /// <summary>
        /// True only when ERA is selected and the sub-model exists and requires an airport.
        /// </summary>
        public bool IsERASelectedAndRequired
        {
            get
            {
                return IsERASelected && (this.EnrouteAlternateContingencyFuelViewModel != null && 
                                         this.EnrouteAlternateContingencyFuelViewModel.IsAirportRequired);
            }
        }

        private bool m_IsERASelected;
        /// <summary>
        /// Every assignment of true reinitializes the sub-model, even when ERA was already
        /// selected, and every assignment raises ValuesChanged.
        /// </summary>
        public bool IsERASelected
        {
            get { return m_IsERASelected; }
            set
            {
                Set(() => IsERASelected, ref m_IsERASelected, value); 

                if (IsERASelected)
                {
                    EnrouteAlternateContingencyFuelViewModel.InitializeValues();
                }

                RaiseValuesChanged();
            }
        }

        private void RaiseValuesChanged()
        {
            ValuesChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Reading Airports may trigger a load with the current search text. Returns null when no
        /// entry has Valid selectability.
        /// </summary>
        IAirport GetFirstValidRCFAirport()
        {
            ObservableCollection<NewAirportDisplayItem> rcfAirports = Airports;
            if (rcfAirports == null)
            {
                return null;
            }

            AirportValidator rcfAirport = rcfAirports.FirstOrDefault(x => x.SelectabilityStatus == AirportSelectabilityStatus.Valid);
            return rcfAirport?.Airport;
        }

        /// <summary>
        /// The alternates and their reference position are both derived from the current RCF
        /// airport; the reference position is then passed into the display conversion.
        /// </summary>
        ObservableCollection<NewAirportDisplayItem> GetAlternateAirports(string searchString)
        {
            RCFHandler rcfHandler = new RCFHandler(FlightSpec, FlightDataController.FlightLog);
            IEnumerable<IAirport> rcfAlternates = rcfHandler.GetRCFAlternates(searchString, Airport);

            ICoordinate referencePosition = rcfHandler.GetRCFAlternatesReferencePosition(Airport);

            var minimumReqRunwayLength = FlightViewModel.GetMinimumRunwayLength(FlightDataController?.Aircraft?.Type);

            return FlightViewModel.ConvertAirportListToAirportDisplayItems(User, rcfAlternates, null, referencePosition, minimumReqRunwayLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
        }

        /// <summary>
        /// Only validates the route: it updates the warning text and flag but stores no resolved
        /// route. Resolution runs from the departure airport to the RCF airport, at the flight
        /// level for the current decision point, preferring FMS SIDs and STARs.
        /// </summary>
        void ResolveATCRoute(EFlightSpecification flightSpec)
        {
            if (flightSpec == null || string.IsNullOrEmpty(ATCRoute) || flightSpec.DepartureAirport == null || Airport == null)
            {
                return;
            }

            IPPS8NavLookupService service = NavLookup.NavLookupService.Instance(flightSpec.DepartureTime);
            string atcRoute = ATCRoute;

            // When no navigation lookup service exists for the departure time, it returns early
            // and the previous warning state stays.
            if (string.IsNullOrEmpty(atcRoute) || service == null)
            {
                return;
            }

            var sidStarInfo = new SidStarInfo
            {
                SidStrategy = SidStarStrategyType.PreferFms,
                StarStrategy = SidStarStrategyType.PreferFms
            };

            var resolveRouteService = new ATCRouteResolverManager(service);

            try
            {
                // The warning is cleared first, so an exception leaves the flag set with empty
                // text and only a debug log entry.
                ATCRouteWarning = string.Empty;
                int flightLevel = flightSpec.GetFlightlevelAtDesicionPoint(FlightSpec.FlightRoute, DecisionPoint);
                var result = resolveRouteService.ResolveAtcRoute(flightSpec.DepartureAirport.Identifier, Airport.Identifier, atcRoute, flightLevel, sidStarInfo);
                ShowInvalidATCRouteWarning = !result.ResolveSuccess;
                if (!result.ResolveSuccess)
                {
                    ATCRouteWarning = result.ATCRouteError;
                }
            }
            catch (Exception exc)
            {
                ShowInvalidATCRouteWarning = true;
                SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(GetType()).Debug("ATC route " + atcRoute + " could not be resolved.", exc);
            }

            return;
        }

        /// <summary>
        /// Resolves the same way as the validation-only overload, but also writes the outcome onto
        /// the route object. The resolved route is cleared first, so a failed or throwing
        /// resolution leaves none stored. On success the route and its FIR list are set.
        /// </summary>
        void ResolveATCRoute(EFlightSpecification flightSpec, ERCFRoute rcfRoute)
        {
            if (flightSpec == null || rcfRoute == null || flightSpec.DepartureAirport == null || Airport == null)
            {
                return;
            }

            IPPS8NavLookupService service = NavLookup.NavLookupService.Instance(flightSpec.DepartureTime);
            string atcRoute = rcfRoute.ATCRoute;

            if (string.IsNullOrEmpty(atcRoute) || service == null)
            {
                return;
            }

            var sidStarInfo = new SidStarInfo
            {
                SidStrategy = SidStarStrategyType.PreferFms,
                StarStrategy = SidStarStrategyType.PreferFms
            };

            var resolveRouteService = new ATCRouteResolverManager(service);

            try
            {
                ATCRouteWarning = string.Empty;
                rcfRoute.SetResolvedAtcRoute(null, null);
                int flightLevel = flightSpec.GetFlightlevelAtDesicionPoint(FlightSpec.FlightRoute, DecisionPoint);
                var result = resolveRouteService.ResolveAtcRoute(flightSpec.DepartureAirport.Identifier, Airport.Identifier, atcRoute, flightLevel, sidStarInfo);
                ShowInvalidATCRouteWarning = !result.ResolveSuccess;
                if (result.ResolveSuccess)
                {
                    rcfRoute.SetResolvedAtcRoute(result.ResolvedRoute, resolveRouteService.GetFirListFromResolvedRoute(flightSpec.DepartureTime, result.ResolvedRoute));
                }
                else
                {
                    ATCRouteWarning = result.ATCRouteError;
                }
            }
            catch (Exception exc)
            {
                ShowInvalidATCRouteWarning = true;
                SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(GetType()).Debug("ATC route " + atcRoute + " could not be resolved.", exc);
            }
        }

        /// <summary>
        /// Validates the alternate route from the RCF airport to the alternate. The flight level
        /// comes from the initial flight level calculation between those two airports.
        /// </summary>
        void ResolveALTATCRoute(EFlightSpecification flightSpec)
        {
            if (flightSpec == null || string.IsNullOrEmpty(ALTATCRoute) || Airport == null || AlternateAirport == null)
            {
                return;
            }

            IPPS8NavLookupService service = NavLookup.NavLookupService.Instance(flightSpec.DepartureTime);
            string atcRoute = ALTATCRoute;

            if (string.IsNullOrEmpty(atcRoute) || service == null)
            {
                return;
            }

            var sidStarInfo = new SidStarInfo
            {
                SidStrategy = SidStarStrategyType.PreferFms,
                StarStrategy = SidStarStrategyType.PreferFms
            };

            var resolveRouteService = new ATCRouteResolverManager(service);

            try
            {
                ALTATCRouteWarning = string.Empty;

                int flightLevel = MFlightLevelCalculator.
                                      GetInitialFlightlevel(FlightSpec, Airport, AlternateAirport, true);
                var result = resolveRouteService.ResolveAtcRoute(Airport.Identifier, AlternateAirport.Identifier, atcRoute, flightLevel, sidStarInfo);
                ShowInvalidALTATCRouteWarning = !result.ResolveSuccess;
                if (!result.ResolveSuccess)
                {
                    ALTATCRouteWarning = result.ATCRouteError;
                }
            }
            catch (Exception exc)
            {
                ShowInvalidALTATCRouteWarning = true;
                SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(GetType()).Debug("ATC route " + atcRoute + " could not be resolved.", exc);
            }

            return;
        }

        /// <summary>
        /// Uses the stored FlightlevelRcfAlt, which ApplyContingencyFuel sets just before calling
        /// this. Unlike the RCF overload, the result is written onto the route even when resolution
        /// failed.
        /// </summary>
        void ResolveALTATCRoute(EFlightSpecification flightSpec, EFlightRoute rcfAltRoute)
        {
            if (flightSpec == null || rcfAltRoute == null || Airport == null || AlternateAirport == null)
            {
                return;
            }

            IPPS8NavLookupService service = NavLookup.NavLookupService.Instance(flightSpec.DepartureTime);
            string atcRoute = rcfAltRoute.ATCRoute;

            if (string.IsNullOrEmpty(atcRoute) || service == null)
            {
                return;
            }

            var sidStarInfo = new SidStarInfo
            {
                SidStrategy = SidStarStrategyType.PreferFms,
                StarStrategy = SidStarStrategyType.PreferFms
            };

            var resolveRouteService = new ATCRouteResolverManager(service);

            try
            {
                ALTATCRouteWarning = string.Empty;
                rcfAltRoute.SetResolvedAtcRoute(null, null);

                int flightLevel = FlightSpec.FlightlevelRcfAlt;
                var result = resolveRouteService.ResolveAtcRoute(Airport.Identifier, AlternateAirport.Identifier, atcRoute, flightLevel, sidStarInfo);
                ShowInvalidALTATCRouteWarning = !result.ResolveSuccess;
                if (!result.ResolveSuccess)
                {
                    ALTATCRouteWarning = result.ATCRouteError;
                }

                IEnumerable<EAirspace> listFirsFromAtcRoute = resolveRouteService.GetFirListFromResolvedRoute(flightSpec.DepartureTime, result);
                rcfAltRoute.SetResolvedAtcRoute(result.ResolvedRoute, listFirsFromAtcRoute);
            }
            catch (Exception exc)
            {
                ShowInvalidALTATCRouteWarning = true;
                SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(GetType()).Debug("ATC route " + atcRoute + " could not be resolved.", exc);
            }
        }

        /// <summary>
        /// Resolves the route stored in FlightSpec, not the edited text, through the flight data
        /// controller at the flight level for the stored RCF point. It runs only when
        /// ShouldATCRouteBeResolved reports a change.
        /// </summary>
        void UpdateInvalidATCRouteWarning()
        {
            if (ShouldATCRouteBeResolved(false))
            {
                ATCRouteWarning = string.Empty;
                var result = FlightDataController.ResolveRoute(FlightSpec, FlightSpec.RCFRoute, FlightSpec.DepartureTime, FlightSpec.GetFlightlevelAtRCFPoint());
                ShowInvalidATCRouteWarning = !result.ResolveSuccess;
                if (!result.ResolveSuccess)
                {
                    ATCRouteWarning = result.ATCRouteError;
                }
            }
        }

        /// <summary>
        /// Resolves the stored alternate route between the current RCF airport and alternate. It
        /// runs only when the alternate inputs changed.
        /// </summary>
        void UpdateInvalidALTATCRouteWarning()
        {
            if (ShouldATCRouteBeResolved(true))
            {
                ALTATCRouteWarning = string.Empty;

                int flightlevel = MFlightLevelCalculator.
                                      GetInitialFlightlevel(FlightSpec, Airport, AlternateAirport, true);

                var result = FlightDataController.ResolveRoute(FlightSpec, FlightSpec.RCFALTRoute, FlightSpec.DepartureTime, flightlevel);
                ShowInvalidALTATCRouteWarning = !result.ResolveSuccess;
                if (!result.ResolveSuccess)
                {
                    ALTATCRouteWarning = result.ATCRouteError;
                }
            }
        }

        #region File compare methods

        /// <summary>
        /// Last values seen by ShouldATCRouteBeResolved, used to detect changes between calls. The
        /// decision point memory is shared by both route kinds.
        /// </summary>
        IAirport m_LastAirport;
        IAirport m_LastAlternateAirport;
        IAirport m_LastAlternateOriginAirport;
        string m_LastDecisionPoint;

        string m_LastATCRoute;
        string m_LastALTATCRoute;

        /// <summary>
        /// Has side effects: each true result records the changed value, so repeating the call with
        /// the same inputs returns false. The first difference found returns at once. For example,
        /// if Airport and DecisionPoint both changed, the first call records only the airport and a
        /// second call reports the decision point. Because the RCF check runs first in
        /// UpdateInvalidRouteWarnings, it consumes a decision point change before the alternate
        /// check can see it.
        /// </summary>
        bool ShouldATCRouteBeResolved(bool isAlternateRoute)
        {
            if (FlightSpec == null)
            {
                return false;
            }

            if (isAlternateRoute)
            {
                // With no alternate, the memory is reset to null, so selecting any alternate
                // afterwards counts as a change.
                if (AlternateAirport == null)
                {
                    m_LastAlternateAirport = AlternateAirport;
                    return false;
                }

                if (m_LastAlternateAirport != AlternateAirport || m_LastAlternateOriginAirport != Airport)
                {
                    m_LastAlternateAirport = AlternateAirport;
                    m_LastAlternateOriginAirport = Airport;
                    return true;
                }

                // Empty route text is neither recorded nor counted as a change.
                if (!string.IsNullOrEmpty(ALTATCRoute) && m_LastALTATCRoute != ALTATCRoute)
                {
                    m_LastALTATCRoute = ALTATCRoute;
                    return true;
                }
            }
            else // Not alternate, so RCF route
            {
                if (Airport == null)
                {
                    m_LastAirport = Airport;
                    return false;
                }

                if (m_LastAirport != Airport)
                {
                    m_LastAirport = Airport;
                    return true;
                }

                if (!string.IsNullOrEmpty(ATCRoute) && m_LastATCRoute != ATCRoute)
                {
                    m_LastATCRoute = ATCRoute;
                    return true;
                }
            }

            if (m_LastDecisionPoint != DecisionPoint)
            {
                m_LastDecisionPoint = DecisionPoint;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Compares the edited values with those stored in FlightSpec in a fixed order, logs the
        /// first difference found and returns true. Routes are compared after trimming, with a
        /// missing stored route treated as empty text. The ERA sub-model is consulted only when all
        /// of these match.
        /// </summary>
        public bool HaveAnyValuesChanged()
        {
            if (FlightSpec == null)
            {
                return false;
            }

            var logger = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(ReducedContingencyFuelViewModel));

            if (Airport != FlightSpec.RCFAirport)
            {
                logger.DebugFormat($"PPS-4449 - {nameof(ReducedContingencyFuelViewModel)} is dirty - Airport has changed");
                return true;
            }

            if (DecisionPoint != FlightSpec.RCFWaypoint)
            {
                logger.DebugFormat($"PPS-4449 - {nameof(ReducedContingencyFuelViewModel)} is dirty - DecisionPoint has changed");
                return true;
            }

            string flightSpecRCFRoute = FlightSpec.RCFRoute == null ? string.Empty : FlightSpec.RCFRoute.ATCRoute.Trim();
            if ((ATCRoute ?? string.Empty).Trim() != flightSpecRCFRoute)
            {
                logger.DebugFormat($"PPS-4449 - {nameof(ReducedContingencyFuelViewModel)} is dirty - ATCRoute has changed");
                return true;
            }
            
            if (AlternateAirport != FlightSpec.RCFAlternate)
            {
                logger.DebugFormat($"PPS-4449 - {nameof(ReducedContingencyFuelViewModel)} is dirty - AlternateAirport has changed");
                return true;
            }

            string flightSpecRCFAltRoute = FlightSpec.RCFALTRoute == null ? string.Empty : FlightSpec.RCFALTRoute.ATCRoute.Trim();
            string altATCRoute = ALTATCRoute?.Trim();

            // The alternate route is compared only when an alternate is stored. For example, if
            // the stored route is the direct-route string and ALTATCRoute is null, the trimmed
            // values differ and the model is dirty.
            if (FlightSpec.RCFAlternate != null)
            {
                if (altATCRoute != flightSpecRCFAltRoute || (string.IsNullOrEmpty(altATCRoute) && flightSpecRCFAltRoute == EFlightRoute.DCTString))
                {
                    logger.DebugFormat($"PPS-4449 - {nameof(ReducedContingencyFuelViewModel)} is dirty - ALTATCRoute has changed");
                    return true;
                }
            }

            return EnrouteAlternateContingencyFuelViewModel.HaveAnyValuesChanged();
        }

        /// <summary>
        /// Each setter fires its own notifications. Clearing ATCRoute and ALTATCRoute skips
        /// resolution because the text is empty, and clearing AlternateAirport raises notifications
        /// for every property.
        /// </summary>
        public void Clear()
        {
            Airport = null;
            AirportSearchText = null;
            ATCRoute = null;
            ATCRouteWarning = null;
            DecisionPoint = null;
            DecisionPoints.Clear();
            AlternateAirport = null;
            AlternateAirportSearchText = null;
            ALTATCRoute = null;
            ALTATCRouteWarning = null;
        }

        /// <summary>
        /// When ERA is not selected, its values are disabled before anything else is written. An
        /// empty ATCRoute is replaced with the default route to Airport. The new RCF route is built
        /// for the decision point and resolved into the stored route object.
        /// </summary>
        public override void ApplyContingencyFuel()
        {
            if (FlightSpec == null)
            {
                return;
            }

            if (!IsERASelected)
            {
                DisableERAValues();
            }

            FlightSpec.IsReducedContingencyFuel = true;
            FlightSpec.RCFAirport = Airport;
            FlightSpec.RCFWaypoint = DecisionPoint;
            FlightSpec.RCFRoute = FlightSpec.RCFFlightRouteController.CreateRCFRoute(FlightSpec.FlightRules, string.IsNullOrEmpty(ATCRoute) ?
                                                                                                          FlightSpec.CreateDefaultRCFRoute(Airport).ATCRoute : ATCRoute, DecisionPoint);
            ResolveATCRoute(FlightSpec, FlightSpec.RCFRoute);

            FlightSpec.RCFAlternate = AlternateAirport;
            // An empty alternate route becomes a direct route. If the alternate route controller
            // is missing, RCFALTRoute ends up null and the alternate step below is skipped.
            FlightSpec.RCFALTRoute = FlightSpec.RCFAlternateFlightRouteController?.CreateFlightRoute(FlightSpec.FlightRules,
                string.IsNullOrEmpty(ALTATCRoute) ? EFlightRoute.DCTString : ALTATCRoute);

            if (FlightSpec.RCFAlternate != null && FlightSpec.RCFALTRoute != null)
            {
                // The alternate flight level is stored before resolving because ResolveALTATCRoute
                // reads FlightlevelRcfAlt.
                FlightSpec.FlightlevelRcfAlt = MFlightLevelCalculator.
                                      GetInitialFlightlevel(FlightSpec, Airport, FlightSpec.RCFAlternate, true);


                ResolveALTATCRoute(FlightSpec, FlightSpec.RCFALTRoute);
            }

            // Settings are created on demand so that the ERA flag always has somewhere to be
            // stored. The ERA airport is copied only when ERA is selected.
            if (FlightSpec.RcfSettings == null)
            {
                FlightSpec.RcfSettings = new Domain.ASFlight.FlightSpecification.RcfSettings();
            }
            FlightSpec.RcfSettings.IsRCFERAFlight = IsERASelected;
            if (FlightSpec.RcfSettings.IsRCFERAFlight)
            {
                FlightSpec.ERAAirport = this.EnrouteAlternateContingencyFuelViewModel.Airport;
            }
            RaiseAllPropertyChanged();
        }

        /// <summary>
        /// Same result as HaveAnyValuesChanged, with an extra debug entry whenever the model is
        /// dirty.
        /// </summary>
        public bool IsDirty()
        {
            bool result = HaveAnyValuesChanged();

            if (result)
            {
                SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(ReducedContingencyFuelViewModel)).DebugFormat($"PPS-4449 - {nameof(ReducedContingencyFuelViewModel)} is dirty - some value(s) have changed");
            }

            return result;
        }

        #endregion
    }
}
