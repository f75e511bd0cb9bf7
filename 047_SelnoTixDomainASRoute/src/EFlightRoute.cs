using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using IAirport = SelnoTix.NavigationDatabase.Interfaces.IAirport;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASRoute.FlightRouteController.Resources;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Shapes;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;

namespace SelnoTix.Domain.ASRoute
{
    public class EFlightRoute : INotifyPropertyTransactionEnabledObject, IComparable<EFlightRoute>, IComparable, IEFlightRoute
    {
        #region constructors

        /// <summary>
        /// InitializeFlightRoute must run first, because it creates the collections and the -1
        /// defaults. The controller is assigned last, and the ATCRoute family of getters
        /// dereferences it, so they must not be read before construction finishes.
        /// </summary>
        internal EFlightRoute(IFlightRouteController controller, string originalAtcRoute)
        {
            InitializeFlightRoute();
            OriginalAtcRoute = originalAtcRoute;
            _flightRouteController = controller;
        }

        internal EFlightRoute(IAirport dep, IAirport dst, IFlightRouteController controller, string originalAtcRoute)
            : this(controller, originalAtcRoute)
        {
            // The fields are set directly rather than through the properties, so the path is built
            // once by setGCPath below instead of once per airport.
            m_ADEP = new EDepartureAirport(this, dep);
            m_DEST = new EDestinationAirport(this, dst);
            m_ATCRoute = FlightRouteControllerTextResources.DCTString;
            setGCPath();
            Assert(false);
        }

        public EFlightRoute(IAirport departureAirport, IAirport destinationAirport, EFlightPath flightPath, IFlightRouteController controller, string originalRoute)
            : this(departureAirport, destinationAirport, controller, originalRoute)
        {
            // Replaces the path that setGCPath built in the chained constructor.
            m_Path = flightPath;
        }

        #endregion constructors

        #region properties

        /// <summary>
        /// Route flight level override flag.
        /// </summary>
        public bool RouteFlightLevelOverrides { get; set; }

        public IEFlightRules FlightRules { get; set; }

        public EPDPFuelPackage PDPFuelPackage
        {
            get { return _pdpFuelPackage; }
            set { _pdpFuelPackage = value; }
        }

        public EPDPTimePackage PDPTimePackage
        {
            get { return _pdpTimePackage; }
            set { _pdpTimePackage = value; }
        }

        /// <summary>
        /// Checks if system is OK.
        /// </summary>
        public bool Assert(bool bThrowIfError = false)
        {
            if (m_ADEP == null)
                return (false);
            if (m_DEST == null)
                return (false);
            if (m_ADEP.Airport == m_DEST.Airport)
                return (false);

            return (true);
        }

        /// <summary>
        /// Database Id of Flightplan when calculated via API
        /// </summary>
        public string FMSId { get; set; }

        /// <summary>
        /// Gets or sets the departure airport.
        /// </summary>
        /// <value>The departure airport.</value>
        public EDepartureAirport DepartureAirport
        {
            get
            {
                return m_ADEP;
            }
            set
            {
                m_ADEP = value;
                // Changing an endpoint rebuilds the path. A missing airport, or two identical
                // ones, clears it. No PropertyChanged is raised.
                setGCPath();
            }
        }

        /// <summary>
        /// Gets or sets the destination airport.
        /// </summary>
        /// <value>The destination airport.</value>
        public EDestinationAirport DestinationAirport
        {
            get
            {
                return m_DEST;
            }
            set
            {
                m_DEST = value;
                setGCPath();
            }
        }

        /// <summary>
        /// As calculated by the EFlightRouteController.
        /// </summary>
        public virtual ASPolyline FlightPath
        {
            get { return m_FlightPath; }
            set
            {
                m_FlightPath = value;
            }
        }

        /// <summary>
        /// As calculated by the EFlightRouteController.
        /// </summary>
        public List<IMainlogWaypoint> RouteWaypoints { get; set; }

        /// <summary>
        /// Route as calculated by the EFlightRouteController based on SID and STAR but as a string instead of a collectionEATCRouteItems.
        /// </summary>
        public virtual string ATCRoute
        {
            // Rebuilt through the controller and formatted on every read; nothing is cached.
            get { return FormatATCRoute(_flightRouteController.GetATCRouteFromATCRouteItems(this)); }
        }

        /// <summary>
        /// Route as calculated by the EFlightRouteController from ATCRouteItems without taking SID and STAR into account.
        /// </summary>
        public virtual string ATCRouteWithoutSIDSTAR
        {
            get { return FormatATCRoute(_flightRouteController.GetATCRouteFromATCRouteItems(this, includeSID: false, includeSTAR: false)); }
        }

        /// <summary>
        /// Route as calculated by the EFlightRouteController from ATCRouteItems without taking SID into account.
        /// </summary>
        public virtual string ATCRouteWithoutSID
        {
            get { return FormatATCRoute(_flightRouteController.GetATCRouteFromATCRouteItems(this, includeSID: false, includeSTAR: true)); }
        }

        /// <summary>
        /// Route as calculated by the EFlightRouteController from ATCRouteItems without taking STAR into account.
        /// </summary>
        public virtual string ATCRouteWithoutSTAR
        {
            get { return FormatATCRoute(_flightRouteController.GetATCRouteFromATCRouteItems(this, includeSID: true, includeSTAR: false)); }
        }

        /// <summary>
        /// Formats the atcRoute as defined by the flightrules object.
        /// </summary>
        /// <param name="unformattedAtcRoute"></param>
        /// <returns></returns>
        private string FormatATCRoute(string unformattedAtcRoute)
        {
            string atcRoute = unformattedAtcRoute;
            // Without FlightRules, the route is returned unformatted and only a debug message is
            // logged.
            if (FlightRules == null)
            {
                ASLogManager.Instance.GetLogger(typeof(EFlightRoute))
                    .Debug("The FlightRoute instance of type: " + this.GetType().ToString() + " with ATC route: " + unformattedAtcRoute + " has no FlightRules set. ATC route will not be formatted");
                return atcRoute;
            }

            atcRoute = FlightRules.FormatATCRoute(atcRoute);
            return atcRoute;
        }

        public bool IsStartOfRouteVFR
        {
            get
            {
                // The first item must be exactly "VFR", compared case-sensitively.
                if (ATCRouteItems != null && ATCRouteItems.Any() && ATCRouteItems.First().ItemName == "VFR")
                    return true;

                return false;
            }
        }

        public bool IsEndOfRouteVFR
        {
            get
            {
                // Matches a route that ends in a slash, an N speed group of four digits, an
                // optional single whitespace and VFR, such as ".../N0120VFR" or ".../N0120 VFR".
                // The match is case-sensitive, and ATCRoute is rebuilt through the controller on
                // every call.
                Regex isVfrRegEx = new Regex(@"\/[N][0-9]{4}\s?VFR$");
                if (isVfrRegEx.Match(this.ATCRoute).Success)
                    return true;

                return false;
            }
        }

        /// <summary>
        /// Collection of all ATC Route Items, in order to build ATC Route String
        /// </summary>
        public EATCRouteItemCollection ATCRouteItems
        {
            get { return m_ATCRouteItems; }
            set
            {
                // Only replacing the whole collection raises notifications. In-place edits such as
                // RemoveFirst or RemoveLast raise nothing from here.
                m_ATCRouteItems = value;
                RaisePropertyChanged("ATCRoute");
                RaisePropertyChanged("IsCalculatedATCRouteDifferentFromATCRoute");
            }
        }

        /// <summary>
        /// Gets or sets the stay items. This method will attach a listener to the property changed event of each item to raise the ATCStayItems property changed.
        /// This is necessary because the stay collection can be added to without the setter being triggered.
        /// </summary>
        public List<EStay> ATCStayItems
        {
            get { return m_STAYS; }
            set
            {
                // Old items are unsubscribed first, so a stay that is no longer part of this route
                // stops raising StayItemsChanged here. A null list simply clears the
                // subscriptions.
                if (m_STAYS != null)
                {
                    foreach (EStay item in m_STAYS)
                    {
                        item.PropertyChanged -= stay_PropertyChanged;
                    }
                }

                m_STAYS = value;

                if (m_STAYS != null)
                    m_STAYS.ForEach(e => { e.PropertyChanged += stay_PropertyChanged; });

                this.RaisePropertyChanged("ATCStayItems");
            }
        }

        public string FirstPointId
        {
            get
            {
                if (ATCRouteItems != null && ATCRouteItems.Any())
                {
                    // DCT items are skipped. Returns string.Empty when the collection is empty or
                    // holds nothing else.
                    EATCRouteItem item = ATCRouteItems.FirstOrDefault(i => i.ItemName != FlightRouteControllerTextResources.DCTString);
                    if (item != null)
                        return item.ItemName;
                }

                return string.Empty;
            }
        }

        public string LastPointId
        {
            get
            {
                if (ATCRouteItems != null && ATCRouteItems.Any())
                {
                    // DCT and IFR marker items are skipped. Returns string.Empty when nothing else
                    // is present.
                    EATCRouteItem item = ATCRouteItems.LastOrDefault(i => i.ItemName != FlightRouteControllerTextResources.DCTString && i.ItemName != FlightRouteControllerTextResources.IFRString);
                    if (item != null)
                        return item.ItemName;
                }

                return string.Empty;
            }
        }

        public string LastPointIdWithoutLevelchange
        {
            get
            {
                var pointId = LastPointId;
                if (ChangeFlightlevelRegex.IsMatch(pointId))
                    return ChangeFlightlevelRegex.Replace(pointId, "");

                return pointId;
            }
        }

        /// <summary>
        /// Matches an optional slash, a speed letter with 3 or 4 digits, then either a level letter
        /// with 3 or 4 digits or VFR, ignoring case. For example "ABCDE/N0450F350" becomes "ABCDE".
        /// </summary>
        private static Regex ChangeFlightlevelRegex = new Regex(@"\/?[M|N|K]\d{3,4}(([F|S]\d{3,4})|(VFR))", RegexOptions.IgnoreCase);

        /// <summary>
        /// Calculated ATC route. Set from outside empty sctring
        /// </summary>
        public virtual string CalculatedATCRoute
        {
            get
            {
                return FormatCalculatedATCRoute(m_CalculatedATCRoute);
            }
            set
            {
                // Compares the formatted old and new values, so a value that differs only in what
                // FlightRules.FormatATCRoute normalises raises no events. The raw value is stored
                // and formatted again on every read.
                if (FormatCalculatedATCRoute(m_CalculatedATCRoute) != FormatCalculatedATCRoute(value))
                {
                    m_CalculatedATCRoute = value;

                    // The plain CalculatedATCRouteChanged event fires before the PropertyChanged
                    // notifications. It is public so listeners bound to a derived list can be
                    // refreshed on demand.
                    RaiseCalculatedATCRouteChanged();

                    RaisePropertyChanged("CalculatedATCRoute");
                    RaisePropertyChanged("IsCalculatedATCRouteDifferentFromATCRoute");
                }
            }
        }

        /// <summary>
        /// SelnoTix/Roster is displaying our route on a DataGridView. For this to work we have to databind it to a list. In order to generate a list from a single
        /// value we use linq, but the linq statement will execute everytime the displayed object valus changes. Cause of our self made event method(SelnoTix/Roster
        /// has no access to event method "CalculatedATCRouteChanged") we have to force the changed event.
        /// </summary>
        public void RaiseCalculatedATCRouteChanged()
        {
            if (CalculatedATCRouteChanged != null)
                CalculatedATCRouteChanged(this, new EventArgs());
        }

        /// <summary>
        /// Sometimes calculated ATC routes can have double DCT's, so we remove them. Spec is on the CONTRAIL calculated routes.
        /// </summary>
        /// <param name="atcRoute"></param>
        /// <returns></returns>
        protected string FormatCalculatedATCRoute(string atcRoute)
        {
            // Null or empty input yields string.Empty, so CalculatedATCRoute never returns null.
            if (string.IsNullOrEmpty(atcRoute))
                return string.Empty;

            if (FlightRules == null)
                return atcRoute;

            return FlightRules.FormatATCRoute(atcRoute);
        }

        public bool IsCalculatedATCRouteDifferentFromATCRoute
        {
            get
            {
                // An empty calculated route never counts as different. Otherwise both sides are
                // compared after formatting.
                if (string.IsNullOrEmpty(CalculatedATCRoute))
                    return false;

                return CalculatedATCRoute != ATCRoute;
            }
        }

        public bool IsCalculatedATCRouteShown { get; set; }

        public string ToggleShowATCRouteTypeText
        {
            get
            {
                return IsCalculatedATCRouteShown ? "Show original ATC Route" : "Show calculated ATC Route";
            }
        }

        /// <summary>
        /// Setting IsCalculatedATCRouteShown directly raises nothing. Only this toggle notifies
        /// listeners of both the flag and the button text.
        /// </summary>
        public void ToggleShowATCRouteType()
        {
            IsCalculatedATCRouteShown = !IsCalculatedATCRouteShown;
            RaisePropertyChanged("ToggleShowATCRouteTypeText");
            RaisePropertyChanged("IsCalculatedATCRouteShown");
        }

        /// <summary>
        /// Gets or sets the SID.
        /// Note that it is not allowed to set this directly from outside.
        /// Use: FlightRouteController.ChangeRouteSidSTAR() or FlightRouteController.ChangeRouteSIDWithSource()
        /// </summary>
        /// <value>The SID.</value>
        public ISidStarWrapper SID
        {
            get { return m_SID; }
            // Changing the SID clears ResolvedAtcRoute, so HasBeenResolved turns false until
            // SetResolvedAtcRoute is called again. The notifications cover every property derived
            // from the SID, including IsMissedApproachSelected.
            private set
            {
                m_SID = value;

                ResolvedAtcRoute = null;

                RaisePropertyChanged("ATCRoute");
                RaisePropertyChanged("IsCalculatedATCRouteDifferentFromATCRoute");
                RaisePropertyChanged("IsMissedApproachSelected");
                RaisePropertyChanged("SidSource");
                RaisePropertyChanged("SID");
            }
        }

        public bool IsFlightSelectedRoute
        {
            get
            {
                return _isFlightSelectedRoute;
            }
            set
            {
                _isFlightSelectedRoute = value;
                RaisePropertyChanged("IsFlightSelectedRoute");
            }
        }

        public bool IsMissedApproachSelected
        {
            get { return this.SID != null && this.SID is MissedApproachWrapper; }
        }

        /// <summary>
        /// Gets or sets the STAR.
        /// Note that it is not allowed to set this directly from outside.
        /// Use: FlightRouteController.ChangeRouteSidSTAR() or FlightRouteController.ChangeRouteSTARWithSource()
        /// </summary>
        /// <value>The STAR.</value>
        public ISidStarWrapper STAR
        {
            get { return m_STAR; }
            // Changing the STAR clears ResolvedAtcRoute in the same way as the SID, so the route
            // must be resolved again.
            private set
            {
                m_STAR = value;

                ResolvedAtcRoute = null;

                RaisePropertyChanged("ATCRoute");
                RaisePropertyChanged("IsCalculatedATCRouteDifferentFromATCRoute");
                RaisePropertyChanged("StarSource");
                RaisePropertyChanged("STAR");
            }
        }

        public ISidStarWrapper Approach
        {
            get { return m_Approach; }
            set
            {
                m_Approach = value;

                RaisePropertyChanged("ATCRoute");
                RaisePropertyChanged("IsCalculatedATCRouteDifferentFromATCRoute");
                RaisePropertyChanged("Approach");
            }
        }

        /// <summary>
        /// Gets or sets the id used internally by Selnotix.
        /// </summary>
        public string Id
        {
            get { return m_Id; }
            set { m_Id = value; }
        }

        public ASLength RouteDistance
        {
            get { return m_RouteDistance; }
            set
            {
                m_RouteDistance = value;

                RaisePropertyChanged("RouteDistance");
            }
        }

        public DateTime LastUsedDate
        {
            get { return m_LastUsedDate; }
            set { m_LastUsedDate = value; }
        }

        public int MaximumFlightLevel
        {
            get { return m_MaximumFlightLevel; }
            set { m_MaximumFlightLevel = value; }
        }

        public int MinimumFlightLevel
        {
            get { return m_MinimumFlightLevel; }
            set { m_MinimumFlightLevel = value; }
        }

        /// <summary>
        /// Optimized crusing flight level calculated by CONTRAIL
        /// </summary>
        public int OptimizedFlightLevel
        {
            get { return m_OptimizedFlightLevel; }
            set { m_OptimizedFlightLevel = value; }
        }

        public int FlightLevel
        {
            get { return m_FlightLevel; }
            set
            {
                // The level is pushed into FlightRules so later ATC route formatting uses it. The
                // resolved route is cleared because it depends on the level. -1 means unset.
                m_FlightLevel = value;

                if (FlightRules != null)
                    FlightRules.Flightlevel = value;

                ResolvedAtcRoute = null;

                RaiseFlightlevelChanged();
                RaisePropertyChanged("FlightLevel");
            }
        }

        public event EventHandler FlightLevelChanged;

        private void RaiseFlightlevelChanged()
        {
            if (FlightLevelChanged != null)
                FlightLevelChanged(this, EventArgs.Empty);
        }

        public string RouteName
        {
            get { return m_RouteName; }
            set { m_RouteName = value; }
        }

        public string RouteKey
        {
            get { return m_RouteKey; }
            set { m_RouteKey = value; }
        }

        public string OldAmexsyRouteKey
        {
            get { return m_OldAmexsyRouteKey; }
            set { m_OldAmexsyRouteKey = value; }
        }

        public int RouteCompareId
        {
            get { return m_RouteCompareId; }
            set
            {
                m_RouteCompareId = value;

                RaisePropertyChanged("RouteCompareId");
            }
        }

        public ASTime RouteTime
        {
            get { return m_RouteTime; }
            set
            {
                m_RouteTime = value;

                RaisePropertyChanged("RouteTime");
            }
        }

        public ASMoney RouteAircraftCost
        {
            get { return m_RouteAircraftCost; }
            set
            {
                m_RouteAircraftCost = value;

                RaisePropertyChanged("RouteAircraftCost");
                RaisePropertyChanged("RouteTotalCost");
            }
        }

        public ASMass RouteAircraftFuel
        {
            get { return m_RouteAircraftFuel; }
            set
            {
                m_RouteAircraftFuel = value;

                RaisePropertyChanged("RouteAircraftFuel");
            }
        }

        public ASMoney RouteAircraftFuelCost
        {
            get { return m_RouteAircraftFuelCost; }
            set
            {
                m_RouteAircraftFuelCost = value;

                RaisePropertyChanged("RouteAircraftFuelCost");
                RaisePropertyChanged("RouteTotalCost");
            }
        }

        public ASMoney RouteTotalCost
        {
            get
            {
                bool coolThatMUIDontHaveUnsetCosts = m_RouteAircraftCost == null && m_RouteAircraftFuelCost == null && RouteOverflightCosts == null;
                if (coolThatMUIDontHaveUnsetCosts)
                    return null;
                else
                    return m_RouteAircraftCost + m_RouteAircraftFuelCost + RouteTotalFlightCost;
            }
        }

        public ASMoney RouteTotalFlightCost
        {
            get
            {
                return _routeTotalFlightCost;
            }
            set
            {
                _routeTotalFlightCost = value;

                RaisePropertyChanged("RouteTotalFlightCost");
                RaisePropertyChanged("RouteTotalCost");
            }
        }

        public ASMoney RouteTerminalChargeCost
        {
            get
            {
                return _routeTerminalChargeCost;
            }
            set
            {
                _routeTerminalChargeCost = value;

                RaisePropertyChanged("RouteTerminalChargeCost");
                RaisePropertyChanged("RouteTotalCost");
            }
        }

        public ASMoney RouteSummedOverflightCost
        {
            get
            {
                return _routeSummedOverflightCost;
            }
            set
            {
                _routeSummedOverflightCost = value;

                RaisePropertyChanged("RouteSummedOverflightCost");
                RaisePropertyChanged("RouteTotalCost");
            }
        }

        /// <summary>
        /// Gets or sets the route overflight costs.
        /// </summary>
        /// <value>The route overflight costs.</value>
        public IEnumerable<IEOverflightCost> RouteOverflightCosts
        {
            get
            {
                return _routeOverflightCosts;
            }
            set
            {
                _routeOverflightCosts = value;

                RaisePropertyChanged("RouteOverflightCosts");
                RaisePropertyChanged("RouteTotalCost");
            }
        }

        /// <summary>
        /// In case this route has been reached by pressing the "Optimze" button in the EXE, the route is kept in the "Route List", and the source of it's costs will be the original route
        /// so we need to keep track of which of the routes in the "Route List" is the original one.
        /// </summary>
        public int OptimizedRouteId
        {
            get { return m_OptimizedRouteId; }
            set
            {
                m_OptimizedRouteId = value;

                RaisePropertyChanged("OptimizedRouteId");
            }
        }

        public ERouteValidationState ValidationState
        {
            get { return m_validationState; }
            set
            {
                m_validationState = value;

                RaisePropertyChanged("ValidationState");
            }
        }

        public ERouteSource RouteSource { get; set; }

        public string RouteCostCurrency
        {
            get { return m_RouteCostCurrency; }
            set { m_RouteCostCurrency = value; }
        }

        public bool RouteCalculationSucceeded { get; set; }

        /// <summary>
        /// The original ATC route that was passed in
        /// </summary>
        public string OriginalAtcRoute
        {
            get
            {
                return m_OriginalAtcRoute;
            }
            set
            {
                m_OriginalAtcRoute = value;

                RaisePropertyChanged("SidSource");
                RaisePropertyChanged("StarSource");
            }
        }

        /// <summary>
        /// The SID source of the SID
        /// </summary>
        public SidStarSource SidSource
        {
            get { return m_SidSource; }
            set
            {
                m_SidSource = value;

                RaisePropertyChanged("SidSource");
            }
        }

        /// <summary>
        /// The STAR source of the STAR
        /// </summary>
        public SidStarSource StarSource
        {
            get { return m_StarSource; }
            set
            {
                m_StarSource = value;

                RaisePropertyChanged("StarSource");
            }
        }

        /// <summary>
        /// The names are plain strings and must match the property names exactly, or bound
        /// listeners will not refresh.
        /// </summary>
        protected void RaisePropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Returns the current subscriber delegate, which is null when nobody is subscribed.
        /// </summary>
        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return PropertyChanged;
        }

        public event EventHandler<EStayChangedEventArgs> StayItemsChanged;

        protected virtual void OnStayItemsChanged(EStayChangedEventArgs e)
        {
            if (StayItemsChanged != null)
            {
                StayItemsChanged(this, e);
            }
        }

        /// <summary>
        /// The sender must be an EStay. The stay and the changed property name are forwarded as
        /// StayItemsChanged.
        /// </summary>
        private void stay_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.OnStayItemsChanged(
                new EStayChangedEventArgs
                {
                    ItemChanged = (EStay)sender,
                    PropertyChanged = e.PropertyName
                });
        }

        public ITransactionController TransactionController { get; set; }
        #endregion properties

        #region private members

        protected IFlightRouteController _flightRouteController;
        private EInflightPath m_Path;
        private EPDPFuelPackage _pdpFuelPackage;
        private EPDPTimePackage _pdpTimePackage;
        private bool _isFlightSelectedRoute;
        private string m_ATCRoute = "";
        private string m_CalculatedATCRoute = "";

        #region Costs

        /// <summary>
        /// The total flight cost.
        /// </summary>
        private ASMoney _routeTotalFlightCost;

        /// <summary>
        /// Part of the above.
        /// </summary>
        private ASMoney _routeTerminalChargeCost;

        /// <summary>
        /// Part of the above.
        /// </summary>
        private ASMoney _routeSummedOverflightCost;

        /// <summary>
        /// Part of the above.
        /// </summary>
        private IEnumerable<IEOverflightCost> _routeOverflightCosts;

        #endregion Costs

        /// <summary>
        /// A new route starts at 0 NM rather than null, so it takes part in distance comparisons.
        /// </summary>
        private ASLength m_RouteDistance = ASLength.Create(new NauticalMile(), 0);
        private ERouteValidationState m_validationState;
        private EDepartureAirport m_ADEP;
        private EDestinationAirport m_DEST;
        private ASPolyline m_FlightPath;
        private EATCRouteItemCollection m_ATCRouteItems;
        private List<EStay> m_STAYS;
        private string m_Id;
        private string m_RouteName = "";
        private string m_RouteKey = "";
        private string m_OldAmexsyRouteKey = "";
        private DateTime m_LastUsedDate;
        private int m_MaximumFlightLevel;
        private int m_MinimumFlightLevel;
        private int m_OptimizedFlightLevel;
        private int m_FlightLevel;
        private int m_RouteCompareId;
        private ASTime m_RouteTime;
        private ASMoney m_RouteAircraftCost;
        private ASMass m_RouteAircraftFuel;
        private ASMoney m_RouteAircraftFuelCost;
        private string m_RouteCostCurrency = "";
        private int m_OptimizedRouteId;
        private ISidStarWrapper m_SID;
        private ISidStarWrapper m_STAR;
        private ISidStarWrapper m_Approach;
        private string m_OriginalAtcRoute;
        private SidStarSource m_SidSource;
        private SidStarSource m_StarSource;

        /// <summary>
        /// In case the iitial SID and STAr needed some changes an event is fired that is registered by the main form.
        /// </summary>
        public event EventHandler CalculatedATCRouteChanged;

        #region routeMessages

        private string _routeRemarks;
        private List<IEFlightRouteMessage> _routeMessages;

        #endregion routeMessages
        private string _gridMoraRemarks;

        #endregion private members

        #region IComparable<EFlightRoute> Members

        /// <summary>
        /// Orders routes by RouteDistance, ascending. A null route or a null distance on either
        /// side counts as equal rather than sorting first or last.
        /// </summary>
        public int CompareTo(EFlightRoute other)
        {
            if (other == null)
                return 0;

            if (other.RouteDistance == null || this.RouteDistance == null)
                return 0;

            if (this.RouteDistance < other.RouteDistance)
                return -1;
            else if (this.RouteDistance > other.RouteDistance)
                return 1;

            return 0;
        }

        #endregion IComparable<EFlightRoute> Members

        #region IComparable Members

        /// <summary>
        /// Any object that is not an EFlightRoute, including null, compares as equal.
        /// </summary>
        public int CompareTo(object obj)
        {
            EFlightRoute otherAsFlightRoute = obj as EFlightRoute;
            if (otherAsFlightRoute == null)
                return 0;

            return CompareTo(otherAsFlightRoute);
        }

        #endregion IComparable Members

        #region Route Creation

        /// <summary>
        /// -1 marks the flight levels and the compare id as not set. ValidationState and
        /// RouteOverflightCosts go through their setters, so they raise PropertyChanged, which has
        /// no subscribers during construction.
        /// </summary>
        protected void InitializeFlightRoute()
        {
            ValidationState = new ERouteValidationState();
            m_RouteTime = null;
            m_RouteCompareId = -1;
            m_MaximumFlightLevel = -1;
            m_MinimumFlightLevel = -1;
            m_OptimizedFlightLevel = -1;
            m_FlightLevel = -1;
            m_RouteAircraftCost = null;
            m_RouteAircraftFuelCost = null;
            m_RouteAircraftFuel = ASMass.Create();
            RouteOverflightCosts = null;
            m_FlightPath = null;
            m_ATCRouteItems = new EATCRouteItemCollection();
            m_STAYS = new List<EStay>();

            TransactionController = new ASInotifyEnabledTransactionController();
            _routeMessages = new List<IEFlightRouteMessage>();
        }

        /// <summary>
        /// Builds an EGCPath only for two present and different airports, and clears the path
        /// otherwise. Returns whether a path was built.
        /// </summary>
        protected bool setGCPath()
        {
            EDepartureAirport dep = this.DepartureAirport;
            EDestinationAirport dst = this.DestinationAirport;
            if ((dep != null) && (dst != null) && (dep.Airport != dst.Airport))
            {
                m_Path = new EGCPath(this, dep, dst);
                return (true);
            }

            m_Path = null;
            return (false);
        }

        public void OnValidationStateChanged()
        {
            this.RaisePropertyChanged("ValidationState");
        }

        #endregion Route Creation

        #region public functions

        #region ATC route

        /// <summary>
        /// ATC route after SID and STAR have been changed implicitly by requirements of PPS.exe
        /// </summary>
        /// <param name="atcRoute"></param>
        /// <param name="keepAnyExistingSIDSTAR">By default, any SID and STAR set on this flight route will be kept. This is to support
        /// calculation of the ATC route (VSC SID Changes), which insists on altering the SID and STAR according to specific needs to PPS.
        /// After the ATC route is calculated, any SID or STAR suggested by VSC must be removed from the flight route.
        /// Calling this method with "false" will always clean up SID and STAR information based on the passedin ATC route. This
        /// is appropriate on routes that are, f.x., loaded from an offline AmexSy airscheule. The default behavior is to keep the
        /// existing SID/STAR set on the flight route, so this parameter can be considered optional. It is needed by VSC, however.</param>
        /// <param name="sidStarCalculationSpecification">Will map certain SID and STAR onto the given ATC route</param>
        internal void InitializeATCRouteItems(string atcRoute, bool keepAnyExistingSIDSTAR, IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            _flightRouteController.InitializeATCRouteItems(this, atcRoute, keepAnyExistingSIDSTAR, sidStarCalculationSpecification);
        }

        #endregion ATC route

        #endregion public functions

        public static string DCTString { get => FlightRouteControllerTextResources.DCTString; }
        /// <summary>
        /// Case and surrounding whitespace are ignored on the route side only. The route is rebuilt
        /// through the controller on every read.
        /// </summary>
        public bool IsDirectRoute { get => ATCRouteWithoutSIDSTAR.ToUpperInvariant().Trim() == DCTString; }
        public SpecificRouteType SpecificRuteType { get ; set ; }

        /// <summary>
        /// Note that this setter is private and shall only be called via SetResolvedAtcRoute
        /// </summary>
        public ResolvedATCRoute ResolvedAtcRoute { get; private set; }

        /// <summary>
        /// RouteDistance is recalculated only for a non-null resolved route; passing null keeps the
        /// previous distance. FIRList is replaced in both cases.
        /// </summary>
        public void SetResolvedAtcRoute(ResolvedATCRoute resolvedAtcRoute, IEnumerable<EAirspace> firList)
        {
            ResolvedAtcRoute = resolvedAtcRoute;
            if (ResolvedAtcRoute != null)
                UpdateRouteDistance();

            FIRList = firList;
        }

        public void UpdateRouteDistance()
        {
            // Takes the accumulated distance of the last path point and treats it as nautical
            // miles. A last point at 512.3 gives 512.3 NM. An empty path leaves RouteDistance
            // unchanged.
            var last = this.GetCompleteRoutePath().LastOrDefault();
            if (last != null)
                this.RouteDistance = ASLength.Create(new NauticalMile(), last.Distance_accumulated);
        }

        public bool HasBeenResolved
        { 
            get
            {
                return (ResolvedAtcRoute != null);
            }
        }

        /// <summary>
        /// Number to use for identifying route in gridview, i.e. used in context menu to remember which route was right-clicked 
        /// </summary>
        public int RouteNumber { get; set; }

        #region contrail messages

        public bool HasRouteCombinedRemarks
        {
            get
            {
                if (string.IsNullOrEmpty(RouteRemarks) && string.IsNullOrEmpty(GridMoraRemarks))
                {
                    return false;
                }
                return true;
            }
        }

        public string GetRouteCombinedRemarks
        {
            get
            {
                // Route remarks come first, and GRID/MORA remarks follow on a new line. When only
                // one of them is present, no separator is added.
                string remarks = string.Empty;

                if (!string.IsNullOrEmpty(_routeRemarks))
                {
                    remarks = _routeRemarks;
                }

                if (!string.IsNullOrEmpty(GridMoraRemarks))
                {
                    if (!string.IsNullOrEmpty(remarks))
                        remarks += Environment.NewLine;

                    remarks += GridMoraRemarks;
                }

                return remarks;
            }
        }

        /// <summary>
        /// This is the remarks filed on the Routes pane "Route and Contrail messages" in PPS.exe 
        /// </summary>
        public string RouteRemarks
        {
            get { return _routeRemarks; }
            set
            {
                _routeRemarks = value;
                RaisePropertyChanged("GetRouteCombinedRemarks"); //This is needed so Prompt can show combined remarks text
                RaisePropertyChanged("HasRouteCombinedRemarks");
            }
        }

        public int? GetRouteMessageType
        {
            get
            {
                // Returns the highest message type as an int, using enum ordering. With no
                // messages but non-empty remarks it falls back to Info, and with neither it
                // returns null.
                if (RouteMessages != null && RouteMessages.Any())
                    return (int)RouteMessages.OrderBy(m => m.Type).Last().Type;
                else if (!string.IsNullOrEmpty(RouteRemarks))
                    return (int)RouteMessageType.INFORMATION;
                else
                    return null;
            }
        }

        /// <summary>
        /// Builds a text grouped by message type, highest type first, with a header line naming the
        /// type whenever it changes and a blank line between groups. For types A, A, B the result
        /// is "A\nmsg1\nmsg2\n\nB\nmsg3". previousMessageType starts at 0, which marks that no
        /// group has been written yet.
        /// </summary>
        public string GetRouteMessages
        {
            get
            {
                string fullText = string.Empty;
                RouteMessageType previousMessageType = 0;
                if (RouteMessages != null && RouteMessages.Any())
                {
                    foreach (IEFlightRouteMessage msg in RouteMessages.OrderByDescending(m => m.Type))
                    {
                        if (!string.IsNullOrEmpty(fullText))
                            fullText += Environment.NewLine;

                        if (!previousMessageType.Equals(msg.Type))
                        {
                            if (!previousMessageType.Equals((RouteMessageType)0))
                                fullText += Environment.NewLine;

                            fullText += msg.Type.ToString();
                            fullText += Environment.NewLine;
                            previousMessageType = msg.Type;
                        }

                        fullText += msg.Message;
                    }
                }

                // Route remarks are appended under an Info header. The header is not repeated when
                // the last message group was already Info, so the remarks join that group.
                if (!string.IsNullOrEmpty(RouteRemarks))
                {
                    if(!string.IsNullOrEmpty(fullText))
                        fullText += Environment.NewLine;                    
                        
                    if (!previousMessageType.Equals(RouteMessageType.INFORMATION))
                    {
                        if (!previousMessageType.Equals((RouteMessageType)0))
                            fullText += Environment.NewLine;

                        fullText += RouteMessageType.INFORMATION.ToString();
                        fullText += Environment.NewLine;
                    }

                    fullText += RouteRemarks;
                }

                return fullText;
            }
        }

        public List<IEFlightRouteMessage> RouteMessages
        {
            get { return _routeMessages; }
            set
            {
                _routeMessages = value;
                RaisePropertyChanged("GetRouteMessageType"); //This is needed so Prompt can show proper background colour
                RaisePropertyChanged("GetRouteMessages");
            }
        }

        //This is from PPS.exe
        public void RouteMessageAdd(string message, RouteMessageType type, string source)
        {
            if (RouteMessages != null)
            {
                // The source is stored upper-cased so RouteMessageRemove matches it regardless of
                // the caller's casing; a null source throws. The message is added to the existing
                // list, so notifications are raised by hand. When RouteMessages is null, the
                // message is dropped.
                RouteMessages.Add(new EFlightRouteMessage(message, type, source.ToUpper()));
                RaisePropertyChanged("GetRouteMessageType"); //This is needed so Prompt can show proper background colour
                RaisePropertyChanged("GetRouteMessages");
            }
        }

        //This is from RoutesForm of PPS.exe
        public void RouteMessageRemove(string source)
        {
            if (RouteMessages != null && RouteMessages.Any())
            {
                lock (this)
                {
                    // Builds a new list and assigns it through the setter, so the change
                    // notifications fire. A list a reader obtained earlier is not modified.
                    List<IEFlightRouteMessage> newRouteMessages = new List<IEFlightRouteMessage>();
                    foreach (IEFlightRouteMessage msg in RouteMessages)
                    {
                        if (!msg.Source.Equals(source.ToUpper()))
                            newRouteMessages.Add(msg);
                    }
                    RouteMessages = newRouteMessages;
                }
            }
        }


        /// <summary>
        /// This is the remarks filed on the Routes pane "GRID/MORA" in PPS.exe 
        /// </summary>
        public string GridMoraRemarks
        {
            get { return _gridMoraRemarks; }
            set
            {
                _gridMoraRemarks = value;
                RaisePropertyChanged("GetRouteCombinedRemarks"); //This is needed so Prompt can show combined remarks text
                RaisePropertyChanged("HasRouteCombinedRemarks");
            }
        }

        #endregion contrail messages

        public IEnumerable<EAirspace> FIRList { get; private set; }

        public bool UseSpecifiedATCRoutingForFiling { get; set; }

        #region Controlling SID and STAR

        /// <summary>
        /// Set the specified SID. Automatically calculates the sid source.
        /// </summary>
        /// <param name="sid"></param>
        /// <param name="sidSource"></param>
        public void SetSID(ISidStarWrapper sid, SidStarSource sidSource)
        {
            SetSIDWithSource(sid, GetSidSource(sid, sidSource));
        }

        /// <summary>
        /// Set the specified SID and its source.
        /// Note that the source is what is persisted, not the SID
        /// </summary>
        /// <param name="sid"></param>
        /// <param name="sidSource"></param>
        public void SetSIDWithSource(ISidStarWrapper sid, SidStarSource sidSource)
        {
            // Direct routes ignore SID changes entirely, and the source is left untouched as well.
            if (IsDirectRoute)
            {
                return;
            }

            // The order matters. A leading DCT is dropped only when a new SID is being set, and
            // then the old SID item is dropped if it is now first. When a SID is already set, the
            // collection must not be empty here, because First() throws on an empty sequence.
            if (sid != null && ATCRouteItems != null && ATCRouteItems.IsFirstItemDCT())
            {
                ATCRouteItems.RemoveFirst();
            }

            if (SID != null && ATCRouteItems != null && ATCRouteItems.First().ItemName == SID.Identifier)
            {
                ATCRouteItems.RemoveFirst();
            }

            SID = sid;
            SidSource = sidSource;
        }

        public void RemoveSid(SidStarSource source = null)
        {
            if (SID == null)
            {
                return;
            }

            string oldSid = SID.Identifier;

            // The route item is removed only when the first named point, with DCT skipped, equals
            // the old SID identifier. Without an explicit source, the source resets to None.
            if (FirstPointId == oldSid)
            {
                ATCRouteItems.RemoveFirst();
            }

            SID = null;
            SidSource = source ?? new SidStarSource(ProcedureSourceType.None);
        }

        /// <summary>
        /// Set the specified STAR. Automatically calculates the sid source
        /// </summary>
        /// <param name="star"></param>
        /// <param name="starSource"></param>
        public void SetSTAR(ISidStarWrapper star, SidStarSource starSource)
        {
            SetSTARWithSource(star, GetStarSource(star, starSource));
        }

        /// <summary>
        /// Set the specified STAR and its source.
        /// Note that the source is what is persisted, not the STAR
        /// </summary>
        /// <param name="star"></param>
        /// <param name="starSource"></param>
        public void SetSTARWithSource(ISidStarWrapper star, SidStarSource starSource)
        {
            // Direct routes ignore STAR changes entirely, and the source is left untouched as
            // well.
            if (IsDirectRoute)
            {
                return;
            }

            // Mirrors SetSIDWithSource at the end of the route: a trailing DCT is dropped first,
            // then the old STAR item if it is last. Last() likewise needs a non-empty collection
            // when a STAR is already set.
            if (star != null && ATCRouteItems != null && ATCRouteItems.IsLastItemDCT())
            {
                ATCRouteItems.RemoveLast();
            }

            if (STAR != null && ATCRouteItems != null && ATCRouteItems.Last().ItemName == STAR.Identifier)
            {
                ATCRouteItems.RemoveLast();
            }

            STAR = star;
            StarSource = starSource;
        }

        public void RemoveStar(SidStarSource source = null)
        {
            if (STAR == null)
            {
                return;
            }

            string oldStar = STAR.Identifier;

            // The route item is removed only when the last named point, with DCT and IFR markers
            // skipped, equals the old STAR identifier. Without an explicit source, the source
            // resets to None.
            if (LastPointId == oldStar)
            {
                ATCRouteItems.RemoveLast();
            }

            STAR = null;
            StarSource = source ?? new SidStarSource(ProcedureSourceType.None);
        }

        /// <summary>
        /// An explicit source always wins. Without one, a null SID gets None. A SID whose
        /// identifier appears in OriginalAtcRoute gets FromSource, and any other SID gets
        /// AutoSelected.
        /// </summary>
        private SidStarSource GetSidSource(ISidStarWrapper sid, SidStarSource sidSource)
        {
            SidStarSource localSidSource = sidSource;

            if (sidSource == null)
            {
                localSidSource = new SidStarSource(ProcedureSourceType.None);

                if (sid == null)
                {
                    return localSidSource;
                }

                bool atcRouteContainsAutoAssignedSid = DoesATCRouteContainProcedureIdentifier(OriginalAtcRoute, sid);

                if (atcRouteContainsAutoAssignedSid)
                {
                    localSidSource = new SidStarSource(ProcedureSourceType.FromSource);
                }
                else
                {
                    localSidSource = new SidStarSource(ProcedureSourceType.AutoSelected);
                }
            }

            return localSidSource;
        }

        private SidStarSource GetStarSource(ISidStarWrapper star, SidStarSource starSource)
        {
            SidStarSource localStarSource = starSource;

            if (starSource == null)
            {
                localStarSource = new SidStarSource(ProcedureSourceType.None);

                if (star == null)
                {
                    return localStarSource;
                }

                bool atcRouteContainsAutoAssignedSid = DoesATCRouteContainProcedureIdentifier(OriginalAtcRoute, star);

                if (atcRouteContainsAutoAssignedSid)
                {
                    localStarSource = new SidStarSource(ProcedureSourceType.FromSource);
                }
                else
                {
                    localStarSource = new SidStarSource(ProcedureSourceType.AutoSelected);
                }
            }

            return localStarSource;
        }

        private static bool DoesATCRouteContainProcedureIdentifier(string atcRoute, ISidStarWrapper procedure)
        {
            if (string.IsNullOrEmpty(atcRoute) || procedure == null)
            {
                return false;
            }

            // Plain case-sensitive substring search, so an identifier that sits inside a longer
            // token also counts as present. The ARINC 424 identifier is checked only when the
            // plain identifier is not found.
            return atcRoute.Contains(procedure.Identifier) || atcRoute.Contains(procedure.Arinc424Identifier);
        }
        #endregion Controlling SID and STAR

        #region VFR Functionality

        public bool DoesRouteContainVFRChange()
        {
            return ATCRoute != null && this.ATCRouteItems.DoesRouteContainVFRChange();
        }

        public bool DoesRouteContainIFRChange()
        {
            return ATCRoute != null && this.ATCRouteItems.DoesRouteContainIFRChange();
        }

        #endregion VFR Functionality
    }
}
