using System.Collections.Generic;
using System.Runtime.CompilerServices;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.Entity.GoogleLocalTime;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.WelnoRex;
using ASUnits = SelnoTix.Utility.ASUnits;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    using System;

    /// <summary>
    /// Holds information for an EFlightSpecification
    /// </summary>
    public partial class EFlightSpecification : IEFlightSpecification
    {

        #region Public Members

        #region Public Properties

        #region NAVData

        /// <summary> Gets the version of the NAV data </summary>
        /// <value> The version of the NAV data </value>
        public INAVDataSet NAVData
        {
            get
            {
                // The cached NAV data set is reused only while the departure time lies inside its
                // validity window (both ends inclusive); otherwise a new set is looked up for the
                // current departure time.
                if (this._navData != null &&
                    this.DepartureTime >= this._navData.ValidFrom &&
                    this.DepartureTime <= this._navData.ValidTo)
                {
                    return this._navData;
                }
                // With no departure time set there is nothing to match a data set against, so null
                // is returned and the cached set is kept rather than replaced.
                if (this.DepartureTime == DateTime.MinValue)
                {
                    return null;
                }
                // The assignment refreshes the cache, so later reads with the same departure time
                // skip the lookup as long as the returned set covers that time. If the lookup
                // yields null, every read repeats it.
                return this._navData = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(this.DepartureTime);
            }
        }

        #endregion

        #region DestinationApproachFuel

        /// <summary> Gets or sets the Destination Approach Fuel </summary>
        /// <value> The Destination Approach Fuel </value>   
        /// 
        public ASMass DestinationApproachFuel { get; set; }

        #endregion

        #region MininimumAlternateFuel

        /// <summary>
        /// Gets or sets the Mininimum Alternate Fuel
        /// </summary>
        /// <value>
        /// The Mininimum Alternate Fuel
        /// </value>
        public ASMass MininimumAlternateFuel { get; set; }

        #endregion

        #region AlternateApproachFuel

        /// <summary>
        /// Gets or sets the Alternate Approach Fuel
        /// </summary>
        /// <value>
        /// The Alternate Approach Fuel
        /// </value>
        public ASMass AlternateApproachFuel { get; set; }

        #endregion

        #region NumberOfAircrafts

        /// <summary>
        /// Gets or sets number of aircrafts
        /// </summary>
        /// <value> The number of aircrafts </value>
        public int NumberOfAircrafts
        {
            get
            {
                return this.m_NumberOfAircrafts;
            }
            set
            {
                using (var transcontroller = ASPropertyAutoTransaction.BeginTransaction(this, nameof(NumberOfAircrafts)))
                {
                    this.m_NumberOfAircrafts = value;
                    transcontroller.Commit();
                }
            }
        }
        #endregion

        #region LastOptimizedRouteTime

        /// <summary> Gets or sets the last date and time where the route was optimized </summary>
        /// <value> The date and time when the route was last optimized </value>
        public DateTime LastOptimizedRouteTime { get; set; }

        #endregion

        /// <summary>
        /// Gets or sets a string containing the route e.g. the waypoint strings
        /// </summary>
        public string RouteToDestination { get; set; }

        #region FlightRoute

        /// <summary>
        /// Gets or sets the flight route containing the flight path from departure to destination
        /// </summary>
        /// <value> The flight route </value>  
        public virtual EFlightRoute FlightRoute
        {
            get { return this.m_Route; }
            set
            {
                using (ASPropertyAutoTransaction transcontroller =
                   ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(FlightRoute)))
                {
                    // The ATC route string is taken before the field is overwritten, so telemetry
                    // can report the old value next to the new one.
                    var originalValue = this.m_Route?.ATCRoute;
                    this.m_Route = value;
                    if (this.m_Route != null)
                    {
                        // The new route gets this specification's transaction controller, so its
                        // own changes take part in the same change tracking.
                        this.m_Route.TransactionController = this.m_subject;
                        // Any route assignment other than null marks the flight level for review,
                        // even when the new route equals the old one.
                        this.ShouldFlightlevelChangeDueToRouteChange = true;
                        // Telemetry is sent only when a previous ATC route existed, so the first
                        // route assigned to a flight is never reported as a change.
                        if (!string.IsNullOrEmpty(originalValue))
                        {
                            TelemetryController.Telemetry.Track(this.User, $"Flight Route changed", new Dictionary<string, string>
                            {
                                { "Original value", originalValue },
                                { "New value", this.m_Route.ATCRoute }
                            });
                        }
                    }

                    // Reduced-contingency-fuel and en-route alternate data are tied to the route,
                    // so they are cleared on every route change except while the flight is being
                    // built from a CB flight.
                    if (!this.IsConstructionFromCBFlightInProgress)
                    {
                        // Setting RCFAirport to null also clears the reduced-contingency-fuel flag
                        // in its setter, which ERAAirport's setter then reads.
                        this.RCFAirport = null;
                        this.RCFWaypoint = null;
                        // ERAAirport is cleared after RCFAirport, so the en-route alternate flag
                        // stays false after a route change.
                        this.ERAAirport = null;
                    }
                    transcontroller.Commit();
                }
            }
        }

        #endregion

        #region ShouldFlightlevelChangeDueToRouteChange

        /// <summary>
        /// Gets whether or not the flight level can be changed due to switching route
        /// This is or should always be set to true if the route is change thus this method is private
        /// </summary>
        /// <value>
        /// True = flight level can be changed due to switch route
        /// </value>
        public bool ShouldFlightlevelChangeDueToRouteChange { get; private set; }

        #endregion

        #region ShouldFlightlevelAlt1ChangeDueToRouteChange
        /// <summary>
        /// Gets or sets wether or not the flight segment should use the current flightlevel a ALT1 or if a new should be proposed
        /// </summary>
        public bool ShouldFlightlevelAlt1ChangeDueToRouteChange { get; set; }
        #endregion

        /// <summary>
        /// Gets or sets wether the original flightlevel used for the ALT1 route should be used or not
        /// </summary>
        public bool UseInitialFlightlevelAlt1 { get; set; }

        #region ShouldFlightlevelAlt2ChangeDueToRouteChange
        /// <summary>
        /// Gets or sets wether or not the flight segment should use the current flightlevel a ALT2 or if a new should be proposed
        /// </summary>
        public bool ShouldFlightlevelAlt2ChangeDueToRouteChange { get; set; }
        #endregion

        /// <summary>
        /// Gets or sets wether the original flightlevel used for the ALT2 route should be used or not
        /// </summary>
        public bool UseInitialFlightlevelAlt2 { get; set; }

        #region ShouldFlightlevelDAltChangeDueToRouteChange
        /// <summary>
        /// Gets wether or not the flight level can be changed due to switching route or not
        /// </summary>
        public bool ShouldFlightlevelDAltChangeDueToRouteChange { get; private set; }
        #endregion

        /// <summary>
        /// Gets or sets wether the original flightlevel used for the DALT route should be used or not
        /// </summary>
        public bool UseInitialFlightlevelDAlt { get; set; }

        #region ShouldFlightlevelPDPChangeDueToRouteChange
        /// <summary>
        /// Gets wether or not the flight level can be changed for the PDP route due to switching route or not
        /// </summary>
        public bool ShouldFlightlevelPDPChangeDueToRouteChange { get; private set; }
        #endregion

        #region DepartureAirport

        /// <summary> Gets or sets the departure airport </summary>
        /// <value> The departure airport </value>
        public IAirport DepartureAirport
        {
            get
            {
                // The route's departure airport takes precedence over the stored field, so the two
                // can differ once a route exists.
                if (this.FlightRoute != null && this.FlightRoute.DepartureAirport != null)
                {
                    return this.FlightRoute.DepartureAirport.Airport;
                }
                return this.m_ADEP;
            }
            set
            {
                // The compare goes against the effective value (route first, then field), not only
                // the field. Assigning the same instance does nothing, so no transaction is opened
                // and no performance report update is sent.
                if (!ReferenceEquals(value, this.DepartureAirport))
                {
                    using (ASPropertyAutoTransaction transcontroller =
                               ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(DepartureAirport), nameof(DepartureFIR)))
                    {
                        // The route is dropped first so the getters below fall back to the stored
                        // fields. Without this, DepartureAirport would still return the old
                        // route's airport and the controller would be built for it.
                        this.FlightRoute = null;
                        // Only EAirport instances are kept. Any other IAirport implementation is
                        // stored as null.
                        this.m_ADEP = value as EAirport;
                        // The destination route controller is rebuilt from the effective departure
                        // and destination airports. Because FlightRoute is null at this point,
                        // these are the stored fields.
                        this.CreateDestinationFlightRouteController(this.DepartureAirport, this.DestinationAirport);
                        transcontroller.Commit();
                    }
                    // The performance report is updated after the commit, so it sees the finished
                    // change.
                    PerformanceReportLogger.UpdateFlightSpecDetails(Gufi, PerformanceReportFlightSpecDetails);
                }
            }
        }
        #endregion

        #region DestinationAirport

        /// <summary> Gets or sets the destination airport </summary>
        /// <value> The destination airport </value>
        public IAirport DestinationAirport
        {
            get
            {
                // Like the departure airport, the destination from the current route takes
                // precedence over the stored field.
                if (this.FlightRoute != null && this.FlightRoute.DestinationAirport != null)
                {
                    return this.FlightRoute.DestinationAirport.Airport;
                }
                return this.m_DEST;
            }
            set
            {
                if (!ReferenceEquals(this.DestinationAirport, value))
                {
                    using (ASPropertyAutoTransaction transcontroller =
                                ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(DestinationAirport), nameof(DestinationFIR)))
                    {
                        // The route is cleared before the new destination is stored, for the same
                        // reason as in the departure setter. Clearing it also resets the RCF and
                        // ERA data through the FlightRoute setter.
                        this.FlightRoute = null;
                        this.m_DEST = value as EAirport;
                        this.CreateDestinationFlightRouteController(this.DepartureAirport, this.DestinationAirport);
                        transcontroller.Commit();
                    }
                    PerformanceReportLogger.UpdateFlightSpecDetails(Gufi, PerformanceReportFlightSpecDetails);
                }
            }
        }

        #endregion

        #region ALT1

        /// <summary>
        /// Gets or sets the ALT1
        /// </summary>
        /// <value>
        /// The ALT1
        /// </value>
        public IAirport ALT1
        {
            get { return this.m_ALT1; }
            set
            {
                using (ASPropertyAutoTransaction transcontroller =
                               ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(ALT1)))
                {
                    // Assigning null clears the airport but leaves the previous ALT1Route,
                    // controller and flags in place.
                    this.m_ALT1 = value as EAirport;
                    if (value != null)
                    {
                        // The ALT1 route starts at the destination airport, so it depends on
                        // DestinationAirport being set first.
                        this.CreateALT1FlightRouteController(this.DestinationAirport, this.ALT1);
                        this.ALT1Route = this.ALT1FlightRouteController.CreateFlightRoute(EFlightRule.GetFlightRules(SpecificRouteType.Alternate1, this));
                        UseInitialFlightlevelAlt1 = true; //When adding new ALT1 airport make sure the intitial flightlevel is used not the current flightlevel
                    }
                    transcontroller.Commit();
                }
            }
        }
        #endregion

        #region EstimatedArrivalTumeALT1

        /// <summary> Gets the estimated arrival time for ALT1 </summary>
        /// <value> The estimated arrival time ATA </value>
        public DateTime EstimatedArrivalTimeALT1
        {
            get
            {
                // Without an alternate, a route or a route time there is no arrival time, and
                // default(DateTime) signals that.
                if (this.ALT1 == null || this.ALT1Route == null ||
                    this.ALT1Route.RouteTime == null)
                {
                    return default(DateTime);
                }
                var result = this.EstimatedArrivalTime;
                // An unset destination arrival time is passed on as unset rather than used as a
                // base for adding route time.
                if (result == default(DateTime))
                {
                    return default(DateTime);
                }
                // The ALT1 route time in seconds is added to the destination arrival time. For
                // example, an arrival at 12:00:00 with a 2,700-second route gives 12:45:00. The -1
                // argument to In is passed through as given.
                return this.EstimatedArrivalTime.AddSeconds(this.ALT1Route.RouteTime.In(new ASUnits.Time.Second(), -1));
            }
        }

        #endregion

        #region ALT2

        /// <summary>
        /// Gets or sets the ALT2
        /// </summary>
        /// <value>
        /// The ALT2
        /// </value>
        public IAirport ALT2
        {
            get
            {
                return this.m_ALT2;
            }
            set
            {
                using (ASPropertyAutoTransaction transcontroller =
                                ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(ALT2)))
                {
                    this.m_ALT2 = value as EAirport;
                    if (value != null)
                    {
                        // The start airport for the ALT2 route comes from
                        // GetAlt2RouteDepartureAirport, not directly from the destination.
                        this.CreateALT2FlightRouteController(this.GetAlt2RouteDepartureAirport(), this.ALT2);
                        this.ALT2Route = this.ALT2FlightRouteController.CreateFlightRoute(EFlightRule.GetFlightRules(SpecificRouteType.Alternate2, this));
                        UseInitialFlightlevelAlt2 = true; //When adding new ALT2 airport make sure the intitial flightlevel is used not the current flightlevel
                    }
                    transcontroller.Commit();
                }
            }
        }
        #endregion

        #region EstimatedArrivalTimeALT2

        /// <summary> Gets the estimated arrival time for ALT2 </summary>
        /// <value> The estimated arrival time for ALT2 </value>
        public DateTime EstimatedArrivalTimeALT2
        {
            get
            {
                if (this.ALT2 == null || this.ALT2Route == null ||
                    this.ALT2Route.RouteTime == null)
                {
                    return default(DateTime);
                }

                var departureTime = this.EstimatedArrivalTime;
                // With the NON-JAR calculation, ALT2 is timed from the arrival at ALT1, chaining
                // destination to ALT1 to ALT2. Otherwise it is timed from the destination arrival.
                if (this.UseNONJARCalculation)
                {
                    departureTime = this.EstimatedArrivalTimeALT1;
                }
                // If the chosen base time is unset (for example, no ALT1 route under NON-JAR),
                // ALT2 has no arrival time either.
                if (departureTime == default(DateTime))
                {
                    return default(DateTime);
                }
                return departureTime.AddSeconds(this.ALT2Route.RouteTime.In(new ASUnits.Time.Second(), -1));
            }
        }

        #endregion

        #region DALT

        /// <summary>
        /// Gets or sets the destination alternate
        /// </summary>
        /// <value>
        /// The destination alternate
        /// </value>
        public IAirport DALT
        {
            get { return this.m_DALT; }
            set
            {
                using (ASPropertyAutoTransaction transcontroller =
                                ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(DALT)))
                {
                    this.m_DALT = value as EAirport;
                    if (value != null)
                    {
                        // The DALT route starts at the departure airport, not the destination.
                        this.CreateDALTFlightRouteController(this.DepartureAirport, this.DALT);
                        this.DALTRoute = this.DALTFlightRouteController.CreateFlightRoute(EFlightRule.GetFlightRules(SpecificRouteType.TakeOffAlternate, this));
                        UseInitialFlightlevelDAlt = true; //When adding new DALT airport make sure the intitial flightlevel is used not the current flightlevel
                    }
                    transcontroller.Commit();
                }
            }
        }

        #endregion

        #region PDPEnrouteAlternateAirport
        /// <summary>
        /// Gets or sets the PDP enroute alternate airport
        /// </summary>
        public IAirport PDPEnrouteAlternateAirport
        {
            get
            {
                return this.m_PDPEnrouteAlternateAirport;
            }
            set
            {
                using (ASPropertyAutoTransaction transcontroller =
                                ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(PDPEnrouteAlternateAirport)))
                {
                    this.m_PDPEnrouteAlternateAirport = value as EAirport;
                    if (value != null)
                    {
                        this.CreatePDPFlightRouteController(this.DepartureAirport, this.PDPEnrouteAlternateAirport);
                        // The PDP route is always built as a direct route under instrument flight
                        // rules, whatever the flight's own rules are.
                        this.PDPRoute = this.PDPFlightRouteController.CreatePDPRoute(new EInstrumentalFlightRules(), EFlightRoute.DCTString, null);
                    }
                    transcontroller.Commit();
                }
            }
        }
        #endregion

        #region RCFAirport

        /// <summary> Gets or sets the RCF airport </summary>
        /// <value> The RCF airport </value>
        public IAirport RCFAirport
        {
            get { return this.m_RCFAirport; }
            set
            {
                // The compare is done before the EAirport cast, so an equal non-EAirport value
                // returns early and one that is not equal is stored as null.
                if (value == this.m_RCFAirport) {return;}

                using (ASPropertyAutoTransaction transcontroller =
                                ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(RCFAirport)))
                {
                    this.m_RCFAirport = value as EAirport;
                    // The RCF controller is rebuilt even when the airport is null.
                    this.CreateRCFFlightRouteController(this.DepartureAirport, this.RCFAirport);
                    // The reduced-contingency-fuel flag follows whether an RCF airport is set,
                    // which ERAAirport's setter reads.
                    this.m_IsReducedContingencyFuel = this.m_RCFAirport != default(EAirport);
                    if (this.m_RCFAirport != default(EAirport))
                    {
                        // When the RCF airport is cleared, RCFRoute keeps its previous value.
                        this.RCFRoute = this.CreateDefaultRCFRoute(this.m_RCFAirport);
                    }
                    transcontroller.Commit();
                }
            }
        }
        public ContingencyFuelSettings ContingencyFuelSettings { get; set; }

        #endregion

        #region RCFAlternate

        /// <summary> Gets or sets the RCF alternate </summary>
        /// <value> The RCF alternate </value>
        public IAirport RCFAlternate
        {
            get
            {
                return this.m_RCFAlternate;
            }
            set
            {
                if (this.m_RCFAlternate == value) { return; }

                using (ASPropertyAutoTransaction transcontroller =
                                ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(RCFAlternate)))
                {
                    this.m_RCFAlternate = value as EAirport;
                    if (value != null)
                    {
                        this.CreateRCFAlternateFlightRouteController(this.RCFAirport, this.RCFAlternate);
                        // The RCF alternate route runs from RCFAirport to RCFAlternate using the
                        // flight's general rules, so RCFAirport should be set first.
                        this.RCFALTRoute = this.RCFAlternateFlightRouteController.CreateFlightRoute(this.FlightRules);
                    }
                    transcontroller.Commit();
                }
            }
        }

        /// <summary>
        /// Builds the RCF route using the currently stored RCFWaypoint as the decision point.
        /// Returns null when no airport is given.
        /// </summary>
        public ERCFRoute CreateDefaultRCFRoute(IAirport rcfAirport)
        {
            if (rcfAirport == null)
            {
                return null;
            }

            return this.CreateDefaultRCFRoute(rcfAirport, this.RCFWaypoint);
        }

        public ERCFRoute CreateDefaultRCFRoute(IAirport rcfAirport, string decisionPoint)
        {
            if (rcfAirport == null)
            {
                return null;
            }

            // This replaces RCFFlightRouteController as a side effect, even when the route
            // returned is not assigned anywhere.
            this.CreateRCFFlightRouteController(this.DepartureAirport, rcfAirport);

            // Without a decision point the route is a plain direct route. With one, the decision
            // point comes first, followed by the direct route string.
            string flightRouteString = string.IsNullOrEmpty(decisionPoint)
                ? EFlightRoute.DCTString
                : decisionPoint + " " + EFlightRoute.DCTString;

            return this.RCFFlightRouteController.CreateRCFRoute(
                new EInstrumentalFlightRules(), flightRouteString, null);
        }

        #endregion

        #region RCFSettings

        public RcfSettings RcfSettings
        {
            get
            {
                return this.m_RcfSettings;
            }
            set
            {
                // This setter has no null check. Subscribing on a null value would throw.
                if (this.m_RcfSettings != null)
                {
                    this.m_RcfSettings.RCFSettingsChanged -= this.RcfSettingsChanged;
                }
                this.m_RcfSettings = value;
                // The handler is removed before it is added, so assigning the same settings again
                // does not register it twice.
                this.m_RcfSettings.RCFSettingsChanged -= this.RcfSettingsChanged;
                this.m_RcfSettings.RCFSettingsChanged += this.RcfSettingsChanged;
            }
        }

        private void RcfSettingsChanged(object sender, EventArgs e)
        {
            // A change raised by the settings object is turned into a route change transaction, so
            // dependent data is recalculated.
            using (ASPropertyAutoTransaction transcontroller =
                                ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, "RCFSettings"))
            {
                this.m_RcfSettings = this.m_RcfSettings;
                transcontroller.Commit();
            }
        }

        /// <summary> Gets or sets the ERA airport </summary>
        /// <value> The ERA airport </value>
        public IAirport ERAAirport
        {
            get { return this.m_ERAAirport; }
            set {
                if (this.m_ERAAirport == value) { return; }

                using (ASPropertyAutoTransaction transcontroller =
                                    ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(ERAAirport)))
                {
                    this.m_ERAAirport = value as EAirport;
                    // A flight counts as an en-route alternate flight only when an ERA airport is
                    // set and reduced contingency fuel is not in use. Setting RCFAirport
                    // afterwards does not update this flag.
                    this.m_IsERAFlight = this.m_ERAAirport != default(EAirport) && !this.IsReducedContingencyFuel;
                    transcontroller.Commit();
                }
            }
        }

        #endregion

        #region RunwayAnalysisDepartureRunway

        public IEAnalysisEnabledRunway RunwayAnalysisDepartureRunway { get; set; }

        #endregion

        #region RunwayAnalysisDestinationRunway

        public IEAnalysisEnabledRunway RunwayAnalysisDestinationRunway { get; set; }

        #endregion

        #region RunwayAnalysisALT1Runway
        public IEAnalysisEnabledRunway RunwayAnalysisALT1Runway { get; set; }
        #endregion

        #region RunwayAnalysisALT2Runway
        public IEAnalysisEnabledRunway RunwayAnalysisALT2Runway { get; set; }
        #endregion

        #region RunwayAnalysisDALTRunway
        public IEAnalysisEnabledRunway RunwayAnalysisDALTRunway { get; set; }
        #endregion

        #region DepartureRunway

        /// <summary>
        /// Gets or sets the departure runway for the flight
        /// </summary>
        public ERunway DepartureRunway
        {
            get
            {
                return this.m_DepartureRunway;
            }
            set
            {
                using (ASPropertyAutoTransaction transController = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(DepartureRunway)))
                {
                    this.m_DepartureRunway = value;
                    // The ATC route items are refreshed only when a route exists. Otherwise the
                    // runway is only stored.
                    if (this.FlightRoute != null)
                    {
                        this.DestinationFlightRouteController.UpdateATCRouteItems(
                            this.FlightRoute, this.DepartureRunway, this.DestinationRunway);
                    }
                    transController.Commit();
                }
            }
        }

        #endregion

        #region DestinationRunway

        /// <summary>
        /// Gets or sets the destination runway for the flight
        /// </summary>
        public ERunway DestinationRunway
        {
            get
            {
                return this.m_DestinationRunway;
            }
            set
            {
                using (ASPropertyAutoTransaction transController = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(DestinationRunway)))
                {
                    this.m_DestinationRunway = value;
                    if (this.FlightRoute != null)
                    {
                        this.DestinationFlightRouteController.UpdateATCRouteItems(
                            this.FlightRoute, this.DepartureRunway, this.DestinationRunway);
                    }
                    transController.Commit();
                }
            }
        }

        #endregion

        #region ALT1Runway

        /// <summary>
        /// Gets or sets the ALT1 runway for the flight
        /// </summary>
        public ERunway ALT1Runway
        {
            get
            {
                return this.m_ALT1Runway;
            }
            set
            {
                using (ASPropertyAutoTransaction transController = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(ALT1Runway)))
                {
                    this.m_ALT1Runway = value;
                    if (this.ALT1Route != null)
                    {
                        // ALT1 items run from the destination runway to the ALT1 runway, matching
                        // the ALT1 route start.
                        this.ALT1FlightRouteController.UpdateATCRouteItems(
                            this.ALT1Route, this.DestinationRunway, this.ALT1Runway);
                    }
                    transController.Commit();
                }
            }
        }

        #endregion

        #region ALT2Runway

        /// <summary>
        /// Gets or sets the ALT2 runway for the flight
        /// </summary>
        public ERunway ALT2Runway
        {
            get
            {
                return this.m_ALT2Runway;
            }
            set
            {
                using (ASPropertyAutoTransaction transController = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(ALT2Runway)))
                {
                    this.m_ALT2Runway = value;
                    if (this.ALT2Route != null)
                    {
                        // The start runway follows the same rule as the ALT2 arrival time: the
                        // ALT1 runway under NON-JAR, otherwise the destination runway.
                        var departureRunway = this.DestinationRunway;
                        if (this.UseNONJARCalculation)
                        {
                            departureRunway = this.ALT1Runway;
                        }
                        this.ALT2FlightRouteController.UpdateATCRouteItems(
                            this.ALT2Route, departureRunway, this.ALT2Runway);
                    }
                    transController.Commit();
                }
            }
        }
        #endregion

        #region DALTRunway

        /// <summary>
        /// Gets or sets the DALT runway for the flight
        /// </summary>
        public ERunway DALTRunway
        {
            get
            {
                return this.m_DALTRunway;
            }
            set
            {
                using (ASPropertyAutoTransaction transController = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, nameof(DALTRunway)))
                {
                    this.m_DALTRunway = value;
                    if (this.DALTRoute != null)
                    {
                        // DALT items run from the departure runway, matching the DALT route
                        // starting at the departure airport.
                        this.DALTFlightRouteController.UpdateATCRouteItems(
                            this.DALTRoute, this.DepartureRunway, this.DALTRunway);
                    }
                    transController.Commit();
                }
            }
        }
        #endregion

        #region IsDepartureAirportUserDefined

        /// <summary>
        /// Gets whether the departure airport is user defined or not
        /// </summary>
        public bool IsDepartureAirportUserDefined => this.IsAirportUserDefined(this.DepartureAirport);

        #endregion

        #region ShouldZZZZBeUsedAsDepartureAirportDesignator

        /// <summary>
        /// Gets or sets if ZZZZ should be used as the departure airport designator
        /// If so the other airport information should be available in for instance flight remarks (RMK)
        /// </summary>
        public bool ShouldZZZZBeUsedAsDepartureAirportDesignator
        {
            get
            {
                return this.m_ShouldZZZZBeUsedAsDepartureAirportDesignator;
            }
            set
            {
                using (ASPropertyAutoTransaction transcontroller = ASPropertyAutoTransaction.BeginTransaction(this, nameof(ShouldZZZZBeUsedAsDepartureAirportDesignator)))
                {
                    this.m_ShouldZZZZBeUsedAsDepartureAirportDesignator = value;
                    transcontroller.Commit();
                }
            }
        }

        #endregion

        #region DepartureFIR

        /// <summary> Gets the FIR containing the departure airport </summary>
        /// <value> The departure FIR </value>   
        public string DepartureFIR
        {
            get
            {
                // The FIR follows the effective departure airport, so it changes with the route's
                // airport when a route exists.
                if (this.DepartureAirport == null)
                {
                    return null;
                }
                return this.DepartureAirport.FIR;
            }
        }
        #endregion

        #region DepartureLocalTime
        public LocalTime DepartureLocalTime
        {
            get
            {
                return this.m_departureLocalTime;
            }
            set
            {
                this.m_departureLocalTime = value;
            }
        }
        #endregion

        #region DestintationLocalTime
        public LocalTime DestintationLocalTime
        {
            get
            {
                return this.m_destintationLocalTime;
            }
            set
            {
                this.m_destintationLocalTime = value;
            }
        }
        #endregion

        #region ALT1LocalTime
        public LocalTime ALT1LocalTime
        {
            get
            {
                return this.m_alt1LocalTime;
            }
            set
            {
                this.m_alt1LocalTime = value;
            }
        }
        #endregion

        #region ALT2LocalTime
        public LocalTime ALT2LocalTime
        {
            get
            {
                return this.m_alt2LocalTime;
            }
            set
            {
                this.m_alt2LocalTime = value;
            }
        }
        #endregion

        #region IsDestinationAirportUserDefined

        /// <summary>
        /// Gets whether the destination airport is user defined or not
        /// </summary>
        public bool IsDestinationAirportUserDefined => this.IsAirportUserDefined(this.DestinationAirport);

        #endregion

        #region ShouldZZZZBeUsedAsDestinationAirportDesignator

        /// <summary>
        /// Gets or sets if ZZZZ should be used as the destination airport designator
        /// If so the other airport information should be available in for instance flight remarks (RMK)
        /// </summary>
        public bool ShouldZZZZBeUsedAsDestinationAirportDesignator
        {
            get
            {
                return this.m_ShouldZZZZBeUsedAsDestinationAirportDesignator;
            }
            set
            {
                using (ASPropertyAutoTransaction transcontroller = ASPropertyAutoTransaction.BeginTransaction(this, nameof(ShouldZZZZBeUsedAsDestinationAirportDesignator)))
                {
                    this.m_ShouldZZZZBeUsedAsDestinationAirportDesignator = value;
                    transcontroller.Commit();
                }
            }
        }

        #endregion

        #region DestinationFIR

        /// <summary> Gets the FIR containing the destination airport </summary>
        /// <value> The destination FIR </value>   
        public string DestinationFIR
        {
            get
            {
                if (this.DestinationAirport == null)
                {
                    return null;
                }
                return this.DestinationAirport.FIR;
            }
        }
        #endregion

        /// <summary>
        /// Gets or sets if SID and STAR should be added to ATC Route in FPL and ServicesSupportData
        /// </summary>
        public bool IncludeSIDSTARInATCRoute { get; set; }

        /// <summary>
        /// Gets or sets if SID should be added to ATC Route in FPL and ServicesSupportData
        /// </summary>
        public bool IncludeSIDInATCRoute { get; set; }

        /// <summary>
        /// Gets or sets if STAR should be added to ATC Route in FPL and ServicesSupportData
        /// </summary>
        public bool IncludeSTARInATCRoute { get; set; }

        /// <summary>
        /// Gets or sets the RoutePart of the route that goes from departure airport to 
        /// Alternate destination enroute
        /// </summary>
        public string RouteToALT1 { get; set; }
        #endregion
        #endregion
    }
}
