/*
 * Drives a procedure-selection screen for the current Route. It lists departure procedures (plus
 * missed approaches on alternate routes), arrival procedures and approaches, and tracks the user's
 * pick in each list. RefreshAll loads the availability list and then rebuilds the three lists:
 * each lookup converts Route with the navigation manager made in the constructor, asks the
 * navigation handler for candidates keyed by the airport pair, filters them by runway and by
 * no-use settings, and wraps them in display items marked available or not with remarks. The
 * Set... methods then match Route's stored procedures back to list entries. Choosing a STAR clears
 * the approach, rebuilds the approach list for that STAR and picks a default approach, which in
 * turn rewrites the approach shown on each STAR entry.
 */
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.ViewModel.SIDSTAR;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;
using GalaSoft.MvvmLight.Command;
using ConfigurationUtilities;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Controller.FlightDataController;
using System.Linq;
using System.Configuration;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Works on behalf of a SpecificRouteTypeModel parent, which supplies the route data
    /// controller, the SID/STAR calculation settings, the specific route type and the end and
    /// cancel actions.
    /// </summary>
    public class SelectProcedureViewModel : ASViewModelBase
    {
        #region Members
        /// <summary>
        /// Stored before the null check, so a null parent is kept as it is; the refresh and command
        /// methods call into it directly.
        /// </summary>
        private SpecificRouteTypeModel Parent { get; set; }
        #endregion

        #region Constructors

        public SelectProcedureViewModel(SpecificRouteTypeModel parent)
        {
            Parent = parent;

            // With no parent, construction stops here, and RouteDataController, the navigation
            // manager and the handler all stay null.
            if (parent == null)
            {
                return;
            }

            RouteDataController = parent.RouteDataController;

            // Only an EFlightSpecification gets a navigation manager. For any other specification
            // type, the tab index keeps its default of 0, and m_NavManager and m_NavHandler remain
            // null, though every procedure lookup below uses them.
            if (!(RouteDataController.FlightSpecification is EFlightSpecification))
            {
                return;
            }

            // The tab index starts at -1; later changes go through the SelectedProcedureTabIndex
            // setter, which raises its change notice.
            SelectedProcedureTabIndex = -1;

            // Navigation data is requested for the departure time, and the handler taken from the
            // manager answers every procedure-specifier query in this class.
            m_NavManager = NavigationDataManagerAccessor.Instance(RouteDataController.DepartureTime, false);
            m_NavHandler = m_NavManager.NavigationHandler;
        }
        #endregion

        #region Properties

        #region SIDS
        private ObservableCollection<SIDDisplayItem> m_AvailableSIDs;
        /// <summary>
        /// Each assignment replaces the whole list and raises a change notice. RefreshSIDs clears
        /// the old collection first and then assigns a new one, so the view sees an empty list
        /// before the filled one.
        /// </summary>
        public ObservableCollection<SIDDisplayItem> AvailableSIDs
        {
            get { return m_AvailableSIDs; }
            set
            {
                m_AvailableSIDs = value;
                RaisePropertyChanged(() => AvailableSIDs);
            }
        }

        public string SIDSelectionHeaderText
        {
            get
            {
                // Alternate routes list missed approaches in the same list as SIDs, so their
                // header names both.
                if (RouteDataController is CAlternate1RouteDataController || RouteDataController is CAlternate2RouteDataController)
                    return "SID/Missed approach";
                else
                    return "SID";
            }
        }

        public void RefreshSIDs()
        {
            // The collection is created on the first call, so Clear always has a target and the
            // view never binds to null after a refresh.
            if (this.AvailableSIDs == null)
            {
                this.AvailableSIDs = new ObservableCollection<SIDDisplayItem>();
            }

            this.AvailableSIDs.Clear();

            // Both airports are needed: the departure airport selects the SIDs, and the
            // destination airport's no-use STAR settings are read during route conversion.
            if (this.RouteDataController == null || this.RouteDataController.DepartureAirport == null || this.RouteDataController.DestinationAirport == null)
            {
                // Not possible to avaluate flightplan in this context
                return;
            }

            if (Route == null || string.IsNullOrEmpty(Route.ATCRoute))
            {
                // Not possible to evaluate flightplan if either route or atc route is missing
                return;
            }

            // Collected into a mutable list so missed approaches and the no-SID entry can be added
            // before the list is published.
            List<SIDDisplayItem> availableSIDs = GetAvailableSIDs(RouteDataController.DepartureAirport, Route).ToList();

            if (this.RouteDataController is CAlternate1RouteDataController || this.RouteDataController is CAlternate2RouteDataController)
            {
                // GetMissedApproaches also writes the parent's specific route type into
                // Route.SpecificRuteType, which the match check in the next statement reads, so
                // this call has to come first.
                List<MissedApproachDisplayItem> missedApproaches = this.GetMissedApproaches(Route);
                availableSIDs.AddRange(missedApproaches);

                // When the alternate route already starts with a missed approach whose identifier
                // equals the main route's approach, the list is published without the no-SID
                // entry, so that choice is not offered.
                if (this.Route.SID != null && this.Route.SID is MissedApproachWrapper && DoesDestinationApproachMatchAlternateMissedApproach(Route.SpecificRuteType))
                {
                    AvailableSIDs = new ObservableCollection<SIDDisplayItem>(availableSIDs);
                    return;
                }
            }

            // In every other case, a no-SID entry goes first, at index 0, ahead of the SIDs and
            // any missed approaches.
            NoSIDDisplayItem noSidDisplayItem = this.CreateNoSidSelectedSid();
            availableSIDs.Insert(0, noSidDisplayItem);

            AvailableSIDs = new ObservableCollection<SIDDisplayItem>(availableSIDs);
        }

        /// <summary>
        /// Compares the main route's approach identifier with the missed approach set as SID on the
        /// alternate route chosen by specificRouteType. Any missing piece, a route type other than
        /// Alternative1 or Alternative2, or a SID that is not a MissedApproachWrapper gives false.
        /// Example: a main approach with identifier A and an ALT2 SID that is a missed approach
        /// with identifier A give true for Alternative2.
        /// </summary>
        private bool DoesDestinationApproachMatchAlternateMissedApproach(SpecificRouteType specificRouteType)
        {
            if (RouteDataController == null || RouteDataController.FlightSpecification == null)
            {
                return false;
            }

            EFlightSpecification flightSpec = RouteDataController.FlightSpecification as EFlightSpecification;
            if (flightSpec == null || flightSpec.FlightRoute == null || flightSpec.FlightRoute.Approach == null)
            {
                return false;
            }

            ISidStarWrapper approach = flightSpec.FlightRoute.Approach;

            EFlightRoute routeToCheck = null;

            if (specificRouteType == SpecificRouteType.Alternative1)
            {
                routeToCheck = flightSpec.ALT1Route;
            }

            if (specificRouteType == SpecificRouteType.Alternative2)
            {
                routeToCheck = flightSpec.ALT2Route;
            }

            if (routeToCheck == null)
            {
                return false;
            }

            if (!(routeToCheck.SID is MissedApproachWrapper))
            {
                return false;
            }

            ISidStarWrapper missedApproach = routeToCheck.SID;

            return approach.Identifier == missedApproach.Identifier;
        }

        /// <summary>
        /// Converts the route using the user's no-use lists and the parent's calculation settings,
        /// asks the procedure specifier for the airport pair for SIDs, filters them by runway and
        /// no-use entries, and turns each remaining SID into a display item. Returns an empty list
        /// when nothing remains.
        /// </summary>
        private IEnumerable<SIDDisplayItem> GetAvailableSIDs(IAirport departureAirport, EFlightRoute selectedRoute)
        {
            List<SIDDisplayItem> SIDDisplayItems = new List<SIDDisplayItem>();

            // A missing runway becomes an empty string; the calculation specification receives it,
            // and it switches off the runway filter below.
            string departureRunwayIdentifier = this.RouteDataController.DepartureRunway == null ? string.Empty : this.RouteDataController.DepartureRunway.Identifier;
            string destinationRunwayIdentifier = this.RouteDataController.DestinationRunway == null ? string.Empty : this.RouteDataController.DestinationRunway.Identifier;

            IESIDSTARCalculationSpecification sidstarCalculationOptions = Parent.GetSidStarCalculationSpecification(departureRunwayIdentifier, destinationRunwayIdentifier);

            // Each no-use dictionary maps a runway key to procedure identifiers; both are passed
            // to the conversion, and the SID one also feeds the filter further down.
            Dictionary<string, List<string>> noUseSids = this.RouteDataController.User.GetNoUseSidsForAirport(departureAirport.Identifier);
            Dictionary<string, List<string>> noUseStars = RouteDataController.User.GetNoUseStarsForAirport(RouteDataController.DestinationAirport.Identifier);

            NavigationDatabase.Route.Route convertedRoute = NewNavConversionMethods.ConvertRoute(m_NavManager, selectedRoute, noUseSids, noUseStars, sidstarCalculationOptions);
            // The key pairs the departure airport with the route's destination airport;
            // null-conditional access passes null for a missing destination instead of throwing.
            string key = m_NavHandler.GetProcedureSpecifierkey(departureAirport.Identifier, selectedRoute?.DestinationAirport?.Airport?.Identifier);
            // Called with an empty string and an empty dictionary; runway and no-use filtering in
            // this method is done by the Where clauses that follow.
            IEnumerable<ISidStarWrapper> possibleSIDs = m_NavHandler.GetProcedureSpecifier(key).AvailableSids(convertedRoute, "", new Dictionary<string, List<string>>());

            // The departure-runway filter applies when the configuration flag is on or the
            // controller is not a destination controller, so a destination route with the flag off
            // lists SIDs for every runway.
            if (this.ShouldOnlyShowAirportProceduresForSelectedRunway || !(RouteDataController is CDestinationRouteDataController))
            {
                if (!string.IsNullOrEmpty(departureRunwayIdentifier))
                {
                    possibleSIDs = possibleSIDs.Where(s => s.RunwayIdentifier == departureRunwayIdentifier);
                }
            }

            // The range [2..] drops the first two characters of each SID's runway identifier
            // before the no-use lookup. A SID is removed only when that shortened key is present
            // and its list contains the SID's identifier.
            possibleSIDs = possibleSIDs.Where(s => !noUseSids.ContainsKey(s.RunwayIdentifier[2..]) || !noUseSids[s.RunwayIdentifier[2..]].Contains(s.Identifier));

            // The Where chains are deferred, so the filters run only when Any and the loop
            // enumerate them here.
            if (possibleSIDs != null && possibleSIDs.Any())
            {

                // The availability list is fetched once and shared by every SID in the loop.
                var availabilities = FlightDataController.GetSIDSTARAvailability(FlightDataController.FlightSpec).ToList();

                foreach (ISidStarWrapper sid in possibleSIDs)
                {
                    // Called for each listed SID before its display item is built.
                    RouteDataController.User.UpdateAdditionalProcedureDistance(sid);

                    SIDDisplayItem displayItem = this.GetSidDisplayItem(sid, availabilities);
                    SIDDisplayItems.Add(displayItem);
                }
            }

            return SIDDisplayItems;
        }

        /// <summary>
        /// Maps Route.SID back onto an entry of AvailableSIDs and assigns it through the
        /// SelectedSID setter, so warnings and notices follow. A route without a SID selects the
        /// no-SID entry. Otherwise an entry must match on identifier, runway and enroute point, and
        /// with no match SelectedSID becomes null. An empty or missing list leaves the selection
        /// untouched.
        /// </summary>
        public void SetSelectedSid()
        {
            if (Route == null)
            {
                return;
            }

            if (this.AvailableSIDs == null || !this.AvailableSIDs.Any())
            {
                return;
            }

            if (Route.SID == null)
            {
                this.SelectedSID = this.AvailableSIDs.FirstOrDefault(s => s is NoSIDDisplayItem);
                return;
            }
            
            this.SelectedSID = this.AvailableSIDs.FirstOrDefault(s => !(s is NoSIDDisplayItem) &&
                                                                 s.DepartureProcedure != null &&
                                                                 s.DepartureProcedure.Identifier == Route.SID.Identifier &&
                                                                 s.DepartureProcedure.RunwayIdentifier == Route.SID.RunwayIdentifier && 
                                                                 s.DepartureProcedure.EnroutePointIdentifier == Route.SID.EnroutePointIdentifier);
        }

        /// <summary>
        /// Starts every SID as available and then lowers it. A no-use SID becomes unavailable, with
        /// a remark naming the CSV configuration when the CSV entry says unavailable and the web
        /// runway settings otherwise. A ByATCOnly SID becomes unavailable as well. Remarks from
        /// both checks are joined by a newline, so a no-use ByATCOnly SID carries two remark lines.
        /// </summary>
        private SIDDisplayItem GetSidDisplayItem(ISidStarWrapper sid, IEnumerable<IESIDSTARAvailability> csvAvailabilities)
        {
            SIDDisplayItem result = new()
            {
                DepartureProcedure = sid,
                IsAvailable = true
            };

            SidStarAvailabilityHelper availabilityHelper = new SidStarAvailabilityHelper();

            var log = ASLogManager.Instance.GetLogger(typeof(SelectProcedureViewModel));

            // First check for "NO USE" setting on a sid
            if (IsNoUseSid(sid))
            {
                // The CSV lookup only decides which remark is written; the SID is unavailable
                // either way.
                IESIDSTARAvailability availability = availabilityHelper.FilterByCSVAvailabilities(sid, csvAvailabilities, FlightDataController.FlightSpec);
                if (availability != null && !availability.IsAvailable)
                {
                    result.IsAvailable = false;
                    result.Remarks = AppendAvailabilityRemarks(result.Remarks, "SID has been marked as NoUse via the CSV-configuration");
                    log.DebugFormat("SID: {0} has been marked as NoUse via the CSV-configuration", result.ProcedureIdentifier);
                }
                else
                {
                    result.IsAvailable = false;
                    result.Remarks = AppendAvailabilityRemarks(result.Remarks, "SID has been marked as NoUse in the Web Preferred Runway Settings");
                    log.DebugFormat("Sid: {0} has been marked as NoUse in the Web Preferred Runway Settings", result.ProcedureIdentifier);
                }
            }
            // Then check for ByAtcOnly setting on sid wrapper
            if (sid.ATCOnly == ByATCType.ByATCOnly)
            {
                result.IsAvailable = false;
                result.Remarks = AppendAvailabilityRemarks(result.Remarks, "SID availability is ByATCOnly - the procedure should normally not be used for flight planning");
                log.DebugFormat("Sid: {0} availability is ByATCOnly - the procedure should normally not be used for flight planning", result.ProcedureIdentifier);
            }

            // Empty or whitespace remarks become null, so an available SID carries no remark at
            // all.
            if (string.IsNullOrWhiteSpace(result.Remarks))
            {
                result.Remarks = null;
            }

            return result;
        }

        /// <summary>
        /// Looks up the SID's own airport in the no-use lists from MSIDSTARAvailabilityManager,
        /// keyed by the full runway identifier. Returns true only when that runway key exists and
        /// lists the SID's identifier. A null SID, no flight data controller or no flight
        /// specification all give false.
        /// </summary>
        private bool IsNoUseSid(ISidStarWrapper sid)
        {
            if (sid == null)
            {
                return false;
            }

            if (FlightDataController == null || RouteDataController.FlightSpecification == null)
            {
                return false;
            }

            IEFlightSpecification flightSpec = RouteDataController.FlightSpecification;
            string airportIdentifier = sid.AirportIdentifier;

            Dictionary<string, List<string>> noUseSids = MSIDSTARAvailabilityManager.GetNoUseSids(flightSpec.User, airportIdentifier);

            return noUseSids.ContainsKey(sid.RunwayIdentifier) && noUseSids[sid.RunwayIdentifier].Any(s => s == sid.Identifier);
        }

        private SIDDisplayItem m_SelectedSID;
        public SIDDisplayItem SelectedSID
        {
            get { return m_SelectedSID; }
            set
            {
                // Set stores the value and raises its notice. The two texts are then reset to null
                // so that a warning from an earlier choice never carries over.
                Set(() => SelectedSID, ref m_SelectedSID, value);
                SIDAvailabilityWarningText = null;
                MissedApproachLimitedSelectionText = null;

                if (value != null)
                {
                    // The warning names the kind of procedure and puts the remarks on a new line.
                    // For example, an unavailable missed approach reads "The selected Missed
                    // Approach Procedure has been marked as unavailable with the remark:",
                    // followed by its remarks.
                    if (value.IsAvailable == false)
                    {
                        string procedureName = "SID";

                        if (value is MissedApproachDisplayItem)
                            procedureName = "Missed Approach Procedure";

                        this.SIDAvailabilityWarningText = string.Format("The selected {0} has been marked as unavailable with the remark:{1}{2}",
                                                                        procedureName, Environment.NewLine, value.Remarks);
                    }

                    // Recomputed for any non-null selection; it is non-empty only on alternate
                    // routes whose main route has an approach.
                    this.MissedApproachLimitedSelectionText = this.GetMissedApproachLimitedSelectionText();
                }

                // Route is announced again along with every selection-dependent flag and text.
                RaisePropertyChanged(() => Route);
                RaiseAllSidStarPropertyChanged();
            }
        }

        /// <summary>
        /// Returns the localized notice only for alternate controllers holding an
        /// EFlightSpecification whose main route has an approach. That is the same case in which
        /// GetMissedApproaches narrows missed approaches to that approach. Otherwise returns an
        /// empty string.
        /// </summary>
        private string GetMissedApproachLimitedSelectionText()
        {
            if (this.RouteDataController == null || this.RouteDataController.FlightSpecification == null)
            {
                return string.Empty;
            }

            if (!(this.RouteDataController is CAlternate1RouteDataController) && !(this.RouteDataController is CAlternate2RouteDataController))
            {
                return string.Empty;
            }

            EFlightSpecification flightSpec = this.RouteDataController.FlightSpecification as EFlightSpecification;
            if (flightSpec == null || flightSpec.FlightRoute == null || flightSpec.FlightRoute.Approach == null)
            {
                return string.Empty;
            }

            return Strings.SelectProcedureView_MissedApproachLimitedSelectionText;
        }

        public bool IsSIDSelected
        {
            // True for any selection, including the no-SID entry; IsNOSIDSelected tells the two
            // apart.
            get { return SelectedSID != null; }
        }

        public bool IsNOSIDSelected
        {
            get { return SelectedSID is NoSIDDisplayItem; }
        }

        private string m_SIDAvailabilityWarningText;
        public string SIDAvailabilityWarningText
        {
            get { return m_SIDAvailabilityWarningText; }
            set
            {
                m_SIDAvailabilityWarningText = value;
                RaisePropertyChanged(() => SIDAvailabilityWarningText);
            }
        }

        private string m_MissedApproachLimitedSelectionText;
        public string MissedApproachLimitedSelectionText
        {
            get { return m_MissedApproachLimitedSelectionText; }
            set
            {
                m_MissedApproachLimitedSelectionText = value;
                RaisePropertyChanged(() => MissedApproachLimitedSelectionText);
            }
        }

        public bool ShouldSIDTabBeEnabled
        {
            // IsViewmodelValid runs first, so the flight specification is read only when the
            // controller, specification and destination airport are all present. The result is
            // false for reclearance and PDP planning flights.
            get { return IsViewmodelValid() && (!RouteDataController.FlightSpecification.IsReclearenceFlight && !RouteDataController.FlightSpecification.IsPDPPlanningFlight); }
        }

        public string AdditionalSIDDistanceText
        {
            // Always empty; no additional distance is shown for SIDs.
            get { return string.Empty; }
        }

        public bool IsSelectedProcedureMissedApproach
        {
            // Missed approaches share the SID list, so this flag tells whether the current pick in
            // that list is one of them.
            get { return SelectedSID != null && SelectedSID is MissedApproachDisplayItem; }
        }

        #region Private members

        /// <summary>
        /// A fresh instance is made on each refresh; SetSelectedSid finds it by its type, not by
        /// reference.
        /// </summary>
        private NoSIDDisplayItem CreateNoSidSelectedSid()
        {
            NoSIDDisplayItem result = new NoSIDDisplayItem()
            {
                IsAvailable = true
            };

            return result;
        }

        /// <summary>
        /// Looks up weather by the departure airport identifier through the lazily created weather
        /// manager. Returns empty text when there is no airport or no weather entry.
        /// </summary>
        public string DepartureAirportWXText
        {
            get
            {
                if (this.RouteDataController == null || this.RouteDataController.DepartureAirport == null)
                {
                    return string.Empty;
                }

                EAirportWX airportWx = this.AirportWeatherManagerInstance.GetWXForAirportICAO(this.RouteDataController.DepartureAirport.Identifier);

                return (airportWx == null) ? "" : airportWx.WXText;
            }
        }

        /// <summary>
        /// Builds display items for the specification's missed approaches. They are filtered by
        /// departure runway and, on alternate routes, by the main route's approach identifier. Each
        /// item's availability and remarks come from the cached availability list when an entry
        /// matches.
        /// </summary>
        private List<MissedApproachDisplayItem> GetMissedApproaches(EFlightRoute selectedRoute)
        {
            List<MissedApproachDisplayItem> missedApproachDisplayItems = new List<MissedApproachDisplayItem>();

            // The route's specific route type is set from the parent before the specification is
            // queried, and it stays set afterwards for the caller's checks.
            selectedRoute.SpecificRuteType = Parent.GetSpecificRoutetype();

            EFlightSpecification flightSpec = this.RouteDataController.FlightSpecification as EFlightSpecification;
            if (flightSpec == null)
            {
                return missedApproachDisplayItems;
            }

            List<MissedApproachWrapper> missedApproaches = flightSpec.GetAllMissedApproaches(selectedRoute).ToList();

            // Filter by departure runway
            string departureRunwayIdentifier = this.RouteDataController.DepartureRunway == null ? string.Empty : this.RouteDataController.DepartureRunway.Identifier;

            // An empty departure runway identifier means no runway filter.
            if (!string.IsNullOrEmpty(departureRunwayIdentifier))
            {
                missedApproaches = missedApproaches.Where(ma => ma.RunwayIdentifier == departureRunwayIdentifier).ToList();
            }

            if (missedApproaches.Any())
            {
                // Filter by destination approach in case of alternate
                if (this.RouteDataController is CAlternate1RouteDataController || this.RouteDataController is CAlternate2RouteDataController)
                {
                    if (flightSpec.FlightRoute != null && flightSpec.FlightRoute.Approach != null)
                    {
                        // Only missed approaches whose identifier equals the main route's approach
                        // remain; with no main approach, the runway-filtered list is kept as it
                        // is.
                        missedApproaches = missedApproaches.Where(m => m.Identifier == flightSpec.FlightRoute.Approach.Identifier).ToList();
                    }
                }

                foreach (MissedApproachWrapper missedApproach in missedApproaches)
                {
                    MissedApproachDisplayItem displayItem = new MissedApproachDisplayItem()
                    {
                        DepartureProcedure = missedApproach,
                        IsAvailable = true
                    };

                    // Reads the list cached by RefreshSIDSTARAvailability, so that has to run
                    // first, as RefreshAll does. With no match, the item keeps its default of
                    // available with no remarks.
                    IESIDSTARAvailability availability = GetAirportProcedureAvailability(missedApproach);

                    if (availability != null)
                    {
                        displayItem.IsAvailable = availability.IsAvailable;
                        displayItem.Remarks = availability.Remarks;
                    }

                    missedApproachDisplayItems.Add(displayItem);
                }
            }

            return missedApproachDisplayItems;
        }

        #endregion Private members
        #endregion SIDS
        #region STARS
        private ObservableCollection<STARDisplayItem> m_AvailableSTARs;
        public ObservableCollection<STARDisplayItem> AvailableSTARs
        {
            get { return m_AvailableSTARs; }
            set
            {
                // For a non-null list, the setter only logs whether the current SelectedSTAR,
                // compared by Guid, appears in the new list; the selection itself is not changed.
                m_AvailableSTARs = value;
                if (value != null)
                {
                    var log = ASLogManager.Instance.GetLogger(typeof(SelectProcedureViewModel));

                    log.DebugFormat("SelectedSTAR is: {0}", SelectedSTAR == null ? "none" : SelectedSTAR.ProcedureIdentifier + " (" + SelectedSTAR.Guid.ToString() + ")");
                    bool includedInNewAvailableSTARs = false;

                    if(SelectedSTAR != null)
                    {
                        includedInNewAvailableSTARs = value.ToList().Any(s => s.Guid == SelectedSTAR.Guid);
                    }
                    
                    log.DebugFormat("SelectedSTAR is included in available star list: {0}", includedInNewAvailableSTARs);
                }
                RaisePropertyChanged(() => AvailableSTARs);
            }
        }

        public string STARSelectionHeaderText
        {
            get
            {
                return "STAR";
            }
        }

        private STARDisplayItem m_SelectedSTAR;
        public STARDisplayItem SelectedSTAR
        {
            get { return m_SelectedSTAR; }
            set
            {
                // Changing the STAR cascades into the approach list, so the order of the steps
                // below matters.
                Set(() => SelectedSTAR, ref m_SelectedSTAR, value);
                STARAvailabilityWarningText = null;

                // This warning puts the remark on the same line after a space, whereas the SID
                // warning puts it on a new line.
                if (value != null && value.IsAvailable == false)
                {
                    STARAvailabilityWarningText = string.Format("The selected STAR has been marked as unavailable with the remark: {0}",
                                                                value.Remarks);
                }

                // Clearing the approach runs UpdateApproachForAvailableStars with null, which
                // removes the approach from every STAR entry that had one before the new approach
                // list is built.
                SelectedApproach = null;
                RaisePropertyChanged(() => Route);
                RaiseAllSidStarPropertyChanged();
                // Rebuilds AvailableApproaches for the new STAR. This does not choose an approach,
                // so SelectedApproach is still null afterwards.
                RefreshApproaches();

                // A default approach is then picked by GetApproach from the fresh list using the
                // current calculation specification; assigning it pushes that approach onto the
                // STAR entries.
                if (SelectedApproach == null || SelectedApproach is NoApproachDisplayItem)
                {
                    if (AvailableApproaches != null && AvailableApproaches.Any())
                    {
                        SelectedApproach = GetApproach(AvailableApproaches, this.GetSidStarCalculationSpecification());
                    }
                }
            }
        }

        public bool IsSTARSelected
        {
            // True also when the no-STAR entry is chosen.
            get { return SelectedSTAR != null; }
        }

        public bool IsNOSTARSelected
        {
            get { return SelectedSTAR is NoSTARDisplayItem; }
        }

        private string m_STARAvailabilityWarningText;
        public string STARAvailabilityWarningText
        {
            get { return m_STARAvailabilityWarningText; }
            set
            {
                m_STARAvailabilityWarningText = value;
                RaisePropertyChanged(() => STARAvailabilityWarningText);
            }
        }

        public void RefreshSTARs()
        {
            if (this.AvailableSTARs == null)
            {
                this.AvailableSTARs = new ObservableCollection<STARDisplayItem>();
            }

            // Clearing raises a collection notice before the early returns, so a refresh that
            // cannot evaluate the route still leaves the view with an empty list.
            this.AvailableSTARs.Clear();

            if (this.RouteDataController == null || this.RouteDataController.DestinationAirport == null)
            {
                return;
            }

            if (Route == null || string.IsNullOrEmpty(Route.ATCRoute))
            {
                // Do not show if either route or atc route is missing
                return;
            }

            // A flight that changes from IFR to VFR gets an empty STAR list, without even the
            // no-STAR entry.
            if (RouteDataController.FlightSpecification.FlightRules is IFRThenVFRFlightRule)
            {
                // No STARS if changing to VFR from IFR
                return;
            }

            List<STARDisplayItem> availableStars = this.GetAvailableSTARs(RouteDataController.DestinationAirport, Route).ToList();

            NoSTARDisplayItem noStarDisplayItem = this.CreateNoStarSelectedStar();
            // The no-STAR entry always sits at index 0, ahead of all real STARs.
            availableStars.Insert(0, noStarDisplayItem);

            AvailableSTARs = new ObservableCollection<STARDisplayItem>(availableStars);
        }

        private NoSTARDisplayItem CreateNoStarSelectedStar()
        {
            NoSTARDisplayItem result = new NoSTARDisplayItem()
            {
                IsAvailable = true
            };

            return result;
        }

        /// <summary>
        /// Follows the same steps as the SID lookup, for arrivals: convert the route, ask the
        /// specifier for possible STARs, filter them by runway and no-use lists, and build a
        /// display item per STAR that also carries a default approach. If nothing remains and the
        /// route already names a STAR, a second conversion forced to that STAR tries to keep it
        /// listed.
        /// </summary>
        private IEnumerable<STARDisplayItem> GetAvailableSTARs(IAirport destinationAirport, EFlightRoute selectedRoute)
        {
            List<STARDisplayItem> STARDisplayItems = new List<STARDisplayItem>();

            if (destinationAirport == null || selectedRoute == null)
            {
                return STARDisplayItems;
            }

            string departureRunwayIdentifier = this.RouteDataController.DepartureRunway == null ? string.Empty : this.RouteDataController.DepartureRunway.Identifier;
            string destinationRunwayIdentifier = this.RouteDataController.DestinationRunway == null ? string.Empty : this.RouteDataController.DestinationRunway.Identifier;

            IESIDSTARCalculationSpecification sidstarCalculationOptions = Parent.GetSidStarCalculationSpecification(departureRunwayIdentifier, destinationRunwayIdentifier);

            Dictionary<string, List<string>> noUseSids = this.RouteDataController.User.GetNoUseSidsForAirport(this.RouteDataController.DepartureAirport.Identifier);
            Dictionary<string, List<string>> noUseStars = RouteDataController.User.GetNoUseStarsForAirport(destinationAirport.Identifier);

            // Feature settings from the user's configuration are copied onto the calculation
            // specification before conversion, so they affect both the STAR candidates and the
            // approaches connected to them.
            if (sidstarCalculationOptions != null)
            {
                FeaturesSettings features = ConfigurationHelper.GetConfiguration(RouteDataController.User).Features;

                sidstarCalculationOptions.ShouldAddApproachEnrouteTransitionsToSTARList = features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
                sidstarCalculationOptions.ShouldAlwaysConnectApproachesToStars = features.ShouldAlwaysConnectApproachesToStarsBool;
            }

            NavigationDatabase.Route.Route convertedRoute = NewNavConversionMethods.ConvertRoute(m_NavManager, selectedRoute, noUseSids, noUseStars, sidstarCalculationOptions);
            string key = m_NavHandler.GetProcedureSpecifierkey(selectedRoute?.DepartureAirport?.Airport?.Identifier, destinationAirport.Identifier);
            // When the route already names a STAR, the specifier is asked to prefer it.
            bool shouldUseNamedStarIfAvailable = selectedRoute.STAR != null;
            IEnumerable<ISidStarWrapper> possibleStars = m_NavHandler.GetProcedureSpecifier(key).PossibleStars(convertedRoute, "", new Dictionary<string, List<string>>(), shouldUseNamedStarIfAvailable);

            // Unlike for SIDs, this runway filter depends only on the configuration flag and on a
            // destination runway being chosen.
            if (this.ShouldOnlyShowAirportProceduresForSelectedRunway == true)
            {
                if (!string.IsNullOrEmpty(destinationRunwayIdentifier))
                {
                    possibleStars = possibleStars.Where(s => s.RunwayIdentifier == destinationRunwayIdentifier);
                }
            }

            // The same shortened-key lookup as for SIDs: the first two characters of the runway
            // identifier are dropped before checking the STAR no-use dictionary.
            possibleStars = possibleStars.Where(s => !noUseStars.ContainsKey(s.RunwayIdentifier[2..]) || !noUseStars[s.RunwayIdentifier[2..]].Contains(s.Identifier));

            // Fetched once and shared by every STAR entry, including the fallback entry below.
            var availabilities = FlightDataController.GetSIDSTARAvailability(FlightDataController.FlightSpec);

            foreach (ISidStarWrapper star in possibleStars)
            {
                // Each STAR gets only the approaches on its own runway; GetStarDisplayItem then
                // picks one of them to show with it.
                List<ISidStarWrapper> availableApproaches = m_NavHandler.GetProcedureSpecifier(key).AvailableApproaches(convertedRoute, "", star, sidstarCalculationOptions.ShouldAlwaysConnectApproachesToStars)
                                                             .Where(a => a.RunwayIdentifier == star.RunwayIdentifier).ToList();

                RouteDataController.User.UpdateAdditionalProcedureDistance(star);

                STARDisplayItem displayItem = this.GetStarDisplayItem(star, availableApproaches, availabilities);
                STARDisplayItems.Add(displayItem);
            }

            // Fallback when filtering left nothing and the route names a STAR. The specification
            // is flagged to force that STAR, the route is converted again, and the first STAR the
            // specifier returns supplies the approaches.
            if (!STARDisplayItems.Any() && selectedRoute.STAR != null)
            {
                sidstarCalculationOptions.ForceUseNamedStar = true;

                NavigationDatabase.Route.Route routeWithOnlyExisingStar = NewNavConversionMethods.ConvertRoute(m_NavManager, selectedRoute, noUseSids, noUseStars, sidstarCalculationOptions, false);

                ISidStarWrapper star = m_NavHandler.GetProcedureSpecifier(key).PossibleStars(routeWithOnlyExisingStar, "", new Dictionary<string, List<string>>(), true).FirstOrDefault();

                if (star != null)
                {
                    List<ISidStarWrapper> availableApproaches = m_NavHandler.GetProcedureSpecifier(key).AvailableApproaches(routeWithOnlyExisingStar, "", star, sidstarCalculationOptions.ShouldAlwaysConnectApproachesToStars)
                    .Where(a => a.RunwayIdentifier == star.RunwayIdentifier).ToList();

                    // The entry wraps the route's own STAR object rather than the one found, while
                    // its approaches come from the found STAR. The fallback adds at most one
                    // entry.
                    STARDisplayItem displayItem = this.GetStarDisplayItem(selectedRoute.STAR, availableApproaches, availabilities);
                    STARDisplayItems.Add(displayItem);
                }
            }

            return STARDisplayItems;
        }

        /// <summary>
        /// Matches Route.STAR to an entry by identifier, runway and enroute point. A route without
        /// a STAR selects the no-STAR entry, and no match gives null. Either assignment runs the
        /// SelectedSTAR setter and its approach cascade.
        /// </summary>
        public void SetSelectedStar()
        {
            if (Route == null)
            {
                return;
            }

            if (this.AvailableSTARs == null || !this.AvailableSTARs.Any())
            {
                return;
            }

            if (Route.STAR == null)
            {
                this.SelectedSTAR = this.AvailableSTARs.FirstOrDefault(s => s is NoSTARDisplayItem);
                return;
            }

            this.SelectedSTAR = this.AvailableSTARs.FirstOrDefault(s => !(s is NoSTARDisplayItem) &&
                                                                 s.STAR != null &&
                                                                 s.STAR.Identifier == Route.STAR.Identifier &&
                                                                 s.STAR.RunwayIdentifier == Route.STAR.RunwayIdentifier &&
                                                                 s.STAR.EnroutePointIdentifier == Route.STAR.EnroutePointIdentifier);
        }

        #region Approach
        /// <summary>
        /// Acts only when Route has an approach, and then also requires the path identifiers to
        /// match. A route without an approach leaves the approach picked by the STAR cascade in
        /// place, and no match gives null.
        /// </summary>
        public void SetSelectedApproach()
        {
            if (Route == null)
            {
                return;
            }

            if (this.AvailableApproaches == null || !this.AvailableApproaches.Any())
            {
                return;
            }

            if (Route.Approach != null)
            {
                this.SelectedApproach = this.AvailableApproaches.FirstOrDefault(s => !(s is NoApproachDisplayItem) &&
                                                                 s.Approach != null &&
                                                                 s.Approach.Identifier == Route.Approach.Identifier &&
                                                                 s.Approach.RunwayIdentifier == Route.Approach.RunwayIdentifier &&
                                                                 s.Approach.EnroutePointIdentifier == Route.Approach.EnroutePointIdentifier &&
                                                                 s.Approach.Path.Identifier == Route.Approach.Path.Identifier);
            }
        }


        /// <summary>
        /// Builds a STAR entry with a default approach and an availability verdict. The CSV
        /// availability entry is applied first, copying its flag and remarks; the no-use and
        /// ByATCOnly checks can then only lower availability and append remarks. Example: a no-use
        /// STAR whose CSV entry is unavailable with remark R ends up unavailable, with R, a newline
        /// and the CSV no-use remark.
        /// </summary>
        private STARDisplayItem GetStarDisplayItem(ISidStarWrapper star, IEnumerable<ISidStarWrapper> availableApproaches, IEnumerable<IESIDSTARAvailability> csvAvailabilities)
        {
            ISidStarWrapper selectedApproach = null;

            // With no approaches on the STAR's runway, the entry carries no approach.
            if (availableApproaches != null && availableApproaches.Any())
            {
                // The approach shown with a STAR is chosen from the STAR's last path point,
                // taking the longest by default.
                selectedApproach = this.GetSingleApproach(availableApproaches, star.Path.LastPoint().Identifier);
            }

            STARDisplayItem result = new()
            {
                STAR = star,
                Approach = selectedApproach,
                IsAvailable = true
            };

            SidStarAvailabilityHelper availabilityHelper = new SidStarAvailabilityHelper();

            IESIDSTARAvailability availability = availabilityHelper.FilterByCSVAvailabilities(star, csvAvailabilities, FlightDataController.FlightSpec);
            if (availability != null)
            {
                result.IsAvailable = availability.IsAvailable;
                result.Remarks = availability.Remarks;
            }

            var log = ASLogManager.Instance.GetLogger(typeof(SelectProcedureViewModel));

            // First check for "NO USE" setting on a star
            if (IsNoUseStar(star))
            {
                // This second lookup only chooses the wording; the STAR is unavailable either way.
                IESIDSTARAvailability csvAvailability = availabilityHelper.FilterByCSVAvailabilities(star, csvAvailabilities, FlightDataController.FlightSpec);
                if (csvAvailability != null && !csvAvailability.IsAvailable)
                {
                    result.IsAvailable = false;
                    result.Remarks = AppendAvailabilityRemarks(result.Remarks, "STAR has been marked as NoUse via the CSV-configuration");
                    log.DebugFormat("STAR: {0} has been marked as NoUse via the CSV-configuration", result.ProcedureIdentifier);
                }
                else
                {
                    result.IsAvailable = false;
                    result.Remarks = AppendAvailabilityRemarks(result.Remarks, "STAR has been marked as NoUse in the Web Preferred Runway Settings");
                    log.DebugFormat("STAR: {0} has been marked as NoUse in the Web Preferred Runway Settings", result.ProcedureIdentifier);
                }
            }
            // Then check for ByAtcOnly setting on star wrapper
            if (star.ATCOnly == ByATCType.ByATCOnly)
            {
                result.IsAvailable = false;
                result.Remarks = AppendAvailabilityRemarks(result.Remarks, "STAR availability is ByATCOnly - the procedure should normally not be used for flight planning");
                log.DebugFormat("STAR: {0} availability is ByATCOnly - the procedure should normally not be used for flight planning", result.ProcedureIdentifier);
            }

            // Whitespace-only remarks, including any copied from the CSV entry, become null.
            if (string.IsNullOrWhiteSpace(result.Remarks))
            {
                result.Remarks = null;
            }

            return result;
        }

        /// <summary>
        /// The STAR counterpart of IsNoUseSid: the airport's no-use STAR list, keyed by the full
        /// runway identifier, must list the STAR's identifier. Missing inputs give false.
        /// </summary>
        private bool IsNoUseStar(ISidStarWrapper star)
        {
            if (star == null)
            {
                return false;
            }

            if (FlightDataController == null || RouteDataController.FlightSpecification == null)
            {
                return false;
            }

            IEFlightSpecification flightSpec = RouteDataController.FlightSpecification;
            string airportIdentifier = star.AirportIdentifier;

            Dictionary<string, List<string>> noUseStars = MSIDSTARAvailabilityManager.GetNoUseStars(flightSpec.User, airportIdentifier);

            return noUseStars.ContainsKey(star.RunwayIdentifier) && noUseStars[star.RunwayIdentifier].Any(s => s == star.Identifier);
        }

        /// <summary>
        /// Resolves a STAR display item to a navigation-database STAR for the given time. It finds
        /// the airport by the STAR's airport identifier and the runway by the item's runway, asks
        /// the converter for STARs of that name, and keeps those on the item's runway. Example:
        /// candidates of 12 and 18 give 18 by default and 12 when shouldUseLongest is false. Any
        /// lookup that finds nothing returns null.
        /// </summary>
        private SidStarWrapper GetStarWrapper(STARDisplayItem star, DateTime dateTime, bool shouldUseLongest = true)
        {
            if (star == null || star.STAR == null)
            {
                return null;
            }

            NavigationDatabase.Entity.EAirport airport = m_NavManager.Repository.Airports.FirstOrDefault(a => a.Identifier == star.STAR.AirportIdentifier);

            if (airport == null)
            {
                return null;
            }

            IRunway runway = null;
            // An empty item runway leaves runway as null for the converter query.
            if (!string.IsNullOrEmpty(star.Runway))
            {
                runway = airport.Runways.FirstOrDefault(r => r.Identifier == star.Runway);
            }

            List<SidStarWrapper> stars = Domain.ASRoute.Entity.Converters.Converter.GetPossibleStars(airport, star.STAR.Identifier, runway, dateTime);

            if (stars == null || !stars.Any())
            {
                return null;
            }

            // Candidates are narrowed to the item's runway; an empty runway keeps only stars with
            // an empty runway identifier. If none remain, null is returned.
            stars = stars.Where(s => s.RunwayIdentifier == star.Runway).ToList();

            if (!stars.Any())
            {
                return null;
            }

            // The longest is taken first and replaced only when the shortest is requested.
            SidStarWrapper selectedStar = stars.OrderByDescending(s => s.Distance).First();

            if (!shouldUseLongest)
            {
                selectedStar = stars.OrderBy(s => s.Distance).First();
            }

            return selectedStar;
        }

        /// <summary>
        /// With no approach, the STAR entry's own distance is used. A STAR connected to the
        /// approach adds the STAR distance up to the approach fix at its last point to the approach
        /// distance, both in nautical miles. Any other STAR and approach pair uses the STAR's own
        /// calculation for unconnected approaches.
        /// </summary>
        public string SelectedSTARDistance
        {
            get
            {
                if (this.SelectedSTAR == null)
                {
                    return string.Empty;
                }

                double calculatedDistance = 0.0;
                STARDisplayItem starItem = this.SelectedSTAR;
                ApproachDisplayItem approachItem = this.SelectedApproach;

                if (approachItem == null)
                {
                    calculatedDistance = starItem.Distance;
                }
                else if (this.IsStarConnectedToApproach(starItem, approachItem))
                {
                    IPoint departureEnrouteFixPoint = starItem.STAR.Path.LastPoint();
                    calculatedDistance = starItem.STAR.DistanceToApproachFix(departureEnrouteFixPoint).In(new NauticalMile()) +
                                            approachItem.Approach.Distance.In(new NauticalMile());
                }
                else
                {
                    calculatedDistance = this.CalculateNonConnectedStarApproachDistance(starItem, approachItem);
                }

                // Math.Round's default rounds halves to even before the cast to int: 42.6 shows
                // "43 NM" and 42.5 shows "42 NM".
                return string.Format("{0} NM", (int)Math.Round(calculatedDistance, 0));
            }
        }

        public string AdditionalSTARDistanceText
        {
            get
            {
                if (this.SelectedSTAR == null)
                {
                    return string.Empty;
                }

                // A missing STAR gives null here, which is treated the same as zero below.
                double? additionalDistance = this.SelectedSTAR.STAR?.AdditionalDistance;

                // Zero or negative distances are hidden; 3.6 would show "Additional distance: 4
                // NM".
                if (additionalDistance is null or <= 0)
                    return string.Empty;
                
                return string.Format("Additional distance: {0} NM", (int)Math.Round(additionalDistance.Value, 0));
            }
        }

        /// <summary>
        /// Missing items or procedures count as not connected, which sends SelectedSTARDistance to
        /// the unconnected calculation.
        /// </summary>
        private bool IsStarConnectedToApproach(STARDisplayItem starItem, ApproachDisplayItem approachItem)
        {
            if (starItem == null || approachItem == null)
            {
                return false;
            }

            if (starItem.STAR == null || approachItem.Approach == null)
            {
                return false;
            }

            return starItem.STAR.IsStarConnectedToApproach(approachItem.Approach);
        }

        /// <summary>
        /// With no approach, falls back to the STAR entry's distance; with no STAR, returns 0.
        /// </summary>
        private double CalculateNonConnectedStarApproachDistance(STARDisplayItem starItem, ApproachDisplayItem approachItem)
        {
            if (starItem == null || starItem.STAR == null)
            {
                return 0.0;
            }

            if (approachItem == null || approachItem.Approach == null)
            {
                return starItem.Distance;
            }

            return starItem.STAR.CalculateNonConnectedStarApproachDistance(approachItem.Approach).In(new NauticalMile());
        }

        /// <summary>
        /// Same weather lookup as for departure, using the destination airport identifier.
        /// </summary>
        public string DestinationAirportWXText
        {
            get
            {
                if (this.RouteDataController == null || this.RouteDataController.DestinationAirport == null)
                {
                    return string.Empty;
                }

                EAirportWX airportWx = this.AirportWeatherManagerInstance.GetWXForAirportICAO(this.RouteDataController.DestinationAirport.Identifier);

                return (airportWx == null) ? "" : airportWx.WXText;
            }
        }

        #endregion Approach
        #region APPROACH

        public string ApproachSelectionHeaderText
        {
            get { return "Approach"; }
        }

        private ApproachDisplayItem m_SelectedApproach;
        public ApproachDisplayItem SelectedApproach
        {
            get { return m_SelectedApproach; }
            set
            {
                // Every assignment, null included, rewrites the approach shown on the STAR entries
                // before the notices are raised.
                Set(() => SelectedApproach, ref m_SelectedApproach, value);
                UpdateApproachForAvailableStars(SelectedApproach);
                RaiseAllSidStarPropertyChanged();
            }
        }

        /// <summary>
        /// Pushes the selected approach onto each real STAR entry whose approach differs. With no
        /// approach selected, entries lose theirs. An entry on the same runway as the approach
        /// takes it directly. Any other entry gets its own default from GetAvailableApproaches and
        /// GetApproach with a runway-mismatch remark, or no approach if none is found.
        /// </summary>
        public void UpdateApproachForAvailableStars(ApproachDisplayItem selectedApproachItem)
        {
            try
            {
                // Loops over a copy of the collection; the entries are the same objects, so
                // changes made to them show in AvailableSTARs.
                ObservableCollection<STARDisplayItem> availableStarsCopy = new ObservableCollection<STARDisplayItem>(this.AvailableSTARs);
                ISidStarWrapper selectedApproach = selectedApproachItem?.Approach;
                // The no-STAR entry and entries that already hold the selected approach, compared
                // by reference, are left alone.
                var starsToBeUpdated = availableStarsCopy.Where(s => s != null && !(s is NoSTARDisplayItem) && s.Approach != selectedApproach).ToList();
                foreach (STARDisplayItem star in starsToBeUpdated)
                {
                    if (selectedApproachItem is NoApproachDisplayItem || selectedApproach == null)
                    {
                        if (star.Approach != null)
                        {
                            star.Approach = null;
                            star.ApproachSelectionRemarks = "No approach selected for this STAR.";
                            continue;
                        }
                    }

                    // Example: an approach on runway R gives a STAR on R that same approach, while
                    // a STAR on another runway has its own approach recomputed.
                    if (star.STAR.RunwayIdentifier == selectedApproach?.RunwayIdentifier)
                    {
                        star.Approach = selectedApproach;
                        star.ApproachSelectionRemarks = "The runway for the selected approach match the runway for this STAR.";
                    }
                    else
                    {
                        IEnumerable<ApproachDisplayItem> availableApproaches = this.GetAvailableApproaches(RouteDataController.DestinationAirport, Route, star);
                        ApproachDisplayItem selectedApproachForStar = this.GetApproach(availableApproaches, this.GetSidStarCalculationSpecification());

                        if (selectedApproachForStar == null)
                        {
                            star.Approach = null;
                            star.ApproachSelectionRemarks = "No approach selected for this STAR.";
                        }
                        else
                        {
                            star.Approach = selectedApproachForStar.Approach;
                            star.ApproachSelectionRemarks = "The runway for the selected approach does NOT match the runway for this STAR.";
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception is written to the console and rethrown unchanged.
                Console.WriteLine(ex);
                throw;
            }
        }

        private ObservableCollection<ApproachDisplayItem> m_AvailableApproaches;
        public ObservableCollection<ApproachDisplayItem> AvailableApproaches
        {
            get { return m_AvailableApproaches; }
            set
            {
                m_AvailableApproaches = value;
                // Also raises every selection-dependent notice, since the approach flags read from
                // this list's selection.
                RaisePropertyChanged(() => AvailableApproaches);
                RaiseAllSidStarPropertyChanged();
            }
        }

        public bool IsApproachSelected
        {
            // True also when the no-approach entry is chosen.
            get { return SelectedApproach != null; }
        }

        public bool IsNOAPPROACHSelected
        {
            get { return SelectedApproach is NoApproachDisplayItem; }
        }

        /// <summary>
        /// Orders by ApproachCategory, then by distance: longest first when UseLongestSIDSTAR or
        /// FullSIDSTARCalculation is set, shortest first when UseShortestSIDSTAR is set. The
        /// shortest check runs second, so it wins when both are set; with none set, the result is
        /// null. Example: two approaches of the same category at 10 and 14 give 14 for longest and
        /// 10 for shortest.
        /// </summary>
        public ApproachDisplayItem GetApproach(IEnumerable<ApproachDisplayItem> availableApproaches, IESIDSTARCalculationSpecification sidstarCalculationOptions)
        {
            ApproachDisplayItem selectedApproach = null;

            if (availableApproaches == null || !availableApproaches.Any())
            {
                return selectedApproach;
            }

            if (sidstarCalculationOptions.UseLongestSIDSTAR || sidstarCalculationOptions.FullSIDSTARCalculation)
            {
                selectedApproach = availableApproaches.OrderBy(a => a.ApproachCategory).ThenByDescending(a => a.Distance).FirstOrDefault();
            }

            if (sidstarCalculationOptions.UseShortestSIDSTAR)
            {
                selectedApproach = availableApproaches.OrderBy(a => a.ApproachCategory).ThenBy(a => a.Distance).FirstOrDefault();
            }

            return selectedApproach;
        }

        /// <summary>
        /// Rebuilds the approach list for the current SelectedSTAR, with a no-approach entry at
        /// index 0; the selection itself is not changed here.
        /// </summary>
        public void RefreshApproaches()
        {
            if (this.AvailableApproaches == null)
            {
                this.AvailableApproaches = new ObservableCollection<ApproachDisplayItem>();
            }

            this.AvailableApproaches.Clear();

            if (this.RouteDataController == null || this.RouteDataController.DestinationAirport == null)
            {
                return;
            }

            if (Route == null || string.IsNullOrEmpty(Route.ATCRoute))
            {
                // Do not show if either route or atc route is missing
                return;
            }

            List<ApproachDisplayItem> availableApproaches = GetAvailableApproaches(RouteDataController.DestinationAirport, Route, SelectedSTAR).ToList();

            NoApproachDisplayItem noApproachDisplayItem = this.CreateNoApproachSelectedApproach();
            availableApproaches.Insert(0, noApproachDisplayItem);

            AvailableApproaches = new ObservableCollection<ApproachDisplayItem>(availableApproaches);

            // The list setter already raised these notices; they are raised again after the list
            // is complete.
            RaiseAllSidStarPropertyChanged();
        }

        private NoApproachDisplayItem CreateNoApproachSelectedApproach()
        {
            NoApproachDisplayItem result = new NoApproachDisplayItem()
            {
                IsAvailable = true
            };

            return result;
        }

        /// <summary>
        /// Converts the route as for STARs, then resolves the given STAR entry to a navigation
        /// STAR. Without one, approaches come from the converted route's last point; with one, they
        /// come from that STAR on its own runway. Each resulting approach becomes an available
        /// display item, and missing inputs or no approaches give an empty list.
        /// </summary>
        public IEnumerable<ApproachDisplayItem> GetAvailableApproaches(IAirport destinationAirport, EFlightRoute selectedRoute, STARDisplayItem star)
        {
            List<ApproachDisplayItem> approachDisplayItems = new List<ApproachDisplayItem>();

            if (destinationAirport == null || selectedRoute == null)
            {
                return approachDisplayItems;
            }

            DateTime dateTime = this.RouteDataController.DepartureTime;

            string departureRunwayIdentifier = this.RouteDataController.DepartureRunway == null ? string.Empty : this.RouteDataController.DepartureRunway.Identifier;
            string destinationRunwayIdentifier = this.RouteDataController.DestinationRunway == null ? string.Empty : this.RouteDataController.DestinationRunway.Identifier;

            IESIDSTARCalculationSpecification sidstarCalculationOptions = Parent.GetSidStarCalculationSpecification(departureRunwayIdentifier, destinationRunwayIdentifier);

            Dictionary<string, List<string>> noUseSids = this.RouteDataController.User.GetNoUseSidsForAirport(this.RouteDataController.DepartureAirport.Identifier);
            Dictionary<string, List<string>> noUseStars = RouteDataController.User.GetNoUseStarsForAirport(destinationAirport.Identifier);

            // The same feature flags as in the STAR lookup are applied, so approaches connect to
            // STARs in the same way in both lists.
            if (sidstarCalculationOptions != null)
            {
                FeaturesSettings features = ConfigurationHelper.GetConfiguration(RouteDataController.User).Features;

                sidstarCalculationOptions.ShouldAddApproachEnrouteTransitionsToSTARList = features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
                sidstarCalculationOptions.ShouldAlwaysConnectApproachesToStars = features.ShouldAlwaysConnectApproachesToStarsBool;
            }

            NavigationDatabase.Route.Route convertedRoute = NewNavConversionMethods.ConvertRoute(m_NavManager, selectedRoute, noUseSids, noUseStars, sidstarCalculationOptions);
            string key = m_NavHandler.GetProcedureSpecifierkey(selectedRoute?.DepartureAirport?.Airport?.Identifier, destinationAirport.Identifier);
            // Uses the longest matching STAR for the departure time; null when the entry is
            // missing, is the no-STAR entry or cannot be resolved.
            var selectedStar = GetStarWrapper(star, dateTime);
            IEnumerable<ISidStarWrapper> approachWrappers = null;
            if (selectedStar == null)
            {
                // get all enroute connections instead of STAR
                string lastRoutePointId = convertedRoute.LastPart;
                approachWrappers = m_NavHandler.GetProcedureSpecifier(key).AvailableApproachesFromEnroutePoint(convertedRoute, "", lastRoutePointId);
            }
            else
            {
                // The STAR's runway replaces the chosen destination runway for both the query and
                // the filter below.
                destinationRunwayIdentifier = selectedStar.RunwayIdentifier;
                approachWrappers = m_NavHandler.GetProcedureSpecifier(key).AvailableApproaches(convertedRoute, destinationRunwayIdentifier, selectedStar, sidstarCalculationOptions.ShouldAlwaysConnectApproachesToStars);
            }

            // Filters to one runway when a STAR was found, or when the configuration flag is on
            // and a destination runway is chosen. Example: with the flag off and no STAR,
            // approaches for all runways are kept.
            if(selectedStar != null || (this.ShouldOnlyShowAirportProceduresForSelectedRunway == true && !string.IsNullOrEmpty(destinationRunwayIdentifier)))
            {
                approachWrappers = approachWrappers.Where(a => a.RunwayIdentifier == destinationRunwayIdentifier);

            }

            if (approachWrappers == null || !approachWrappers.Any())
            {
                return approachDisplayItems;
            }

            foreach (ISidStarWrapper approach in approachWrappers)
            {
                ApproachDisplayItem displayItem = new ApproachDisplayItem()
                {
                    Approach = approach,
                    IsAvailable = true
                };
                approachDisplayItems.Add(displayItem);
            }

            return approachDisplayItems;
        }

        /// <summary>
        /// Passes the call straight to the navigation handler; the defaults are no point identifier
        /// and the longest approach.
        /// </summary>
        private ISidStarWrapper GetSingleApproach(IEnumerable<ISidStarWrapper> availableApproaches, string lastRoutePointId = "", bool shouldTakeLongest = true)
        {
            return m_NavHandler.GetSingleApproach(availableApproaches, lastRoutePointId, shouldTakeLongest);
        }

        #endregion APPROACH
        #endregion STARS
        #endregion PROPERTIES
        #region IControlAccessor
        private EFlightRoute m_Route;
        public EFlightRoute Route
        {
            get { return m_Route; }
            set
            {
                // Assigning only raises the change notice; the procedure lists are rebuilt from
                // Route by RefreshAll or the separate Refresh methods.
                Set(() => Route, ref m_Route, value);
            }
        }
        #endregion IControlAccessor

        #region IFlightDataController

        /// <summary>
        /// Get-only: set once in the constructor from the parent, and null when the parent was
        /// null.
        /// </summary>
        private CRouteDataController RouteDataController { get; }

        public CFlightDataController FlightDataController
        {
            // Null whenever the route data controller is null; several checks below rely on this
            // to bail out early.
            get { return RouteDataController?.FlightDataController; }
        }

        /// <summary>
        /// Cached by RefreshSIDSTARAvailability and read only by GetAirportProcedureAvailability
        /// for missed approaches; SID and STAR entries fetch a fresh availability list instead.
        /// </summary>
        private IEnumerable<IESIDSTARAvailability> m_SIDSTARAvailabilityList;
        private NavigationManager m_NavManager;
        private NavigationHandler m_NavHandler;

        private void RefreshSIDSTARAvailability()
        {
            if (FlightDataController != null)
            {
                // Stays unchanged when there is no flight data controller.
                m_SIDSTARAvailabilityList = FlightDataController.GetSIDSTARAvailability(RouteDataController.FlightSpecification as EFlightSpecification);
            }
        }

        #endregion IFlightDataController

        #region IFlightPlanningInformationPresentor

        private int m_SelectedProcedureTabIndex;
        public int SelectedProcedureTabIndex
        {
            get { return m_SelectedProcedureTabIndex; }
            set
            {
                m_SelectedProcedureTabIndex = value;
                RaisePropertyChanged("SelectedProcedureTabIndex");
            }
        }

        public bool ShouldOnlyShowAirportProceduresForSelectedRunway
        {
            get
            {
                bool result;
                // Read from the app settings on every access. A missing or unparsable value leaves
                // false, so runway filtering is off by default, and "true" is accepted in any
                // letter case.
                bool.TryParse(ConfigurationManager.AppSettings["ShouldOnlyShowAirportProceduresForSelectedRunway"], out result);
                return result;
            }
        }

        /// <summary>
        /// Returns the first cached entry whose filters all fit the procedure. The airport must
        /// match, at least one of point id and procedure ident must be set, and each one that is
        /// set must match. A set aircraft type must equal the flight's, a set time window must
        /// contain the departure time, and a set from/to airport must equal the destination.
        /// Returns null when nothing matches.
        /// </summary>
        private IESIDSTARAvailability GetAirportProcedureAvailability(ISidStarWrapper procedure)
        {
            return m_SIDSTARAvailabilityList.Where(a =>
            {
                if (a.Airport == null || a.Airport.Identifier != procedure.AirportIdentifier)
                {
                    return false;
                }

                if (string.IsNullOrEmpty(a.PointId) && string.IsNullOrEmpty(a.ProcedureIdent))
                {
                    return false;
                }

                if ((!string.IsNullOrEmpty(a.ProcedureIdent)) && a.ProcedureIdent != procedure.Identifier)
                {
                    return false;
                }

                if ((!string.IsNullOrEmpty(a.PointId)) && a.PointId != procedure.EnroutePointIdentifier)
                {
                    return false;
                }

                if (a.TypeOfAircraft != null && !a.TypeOfAircraft.Equals(this.RouteDataController.FlightSpecification.Aircraft))
                {
                    return false;
                }

                // Both bounds are inclusive: with FromTime 10:00 and ToTime 12:00, a 10:00
                // departure is accepted and a 12:01 departure is rejected.
                if ((a.FromTime != null && a.FromTime > RouteDataController.FlightSpecification.DepartureTime)
                    || (a.ToTime != null && a.ToTime < RouteDataController.FlightSpecification.DepartureTime))
                {
                    return false;
                }

                if (a.FromToAirport != null && a.FromToAirport != this.RouteDataController.FlightSpecification.DestinationAirport)
                {
                    return false;
                }

                return true;
            }).ToList().FirstOrDefault();
        }

        #endregion IFlightPlanningInformationPresentor

        #region Utility functions

        /// <summary>
        /// Checks the controller, its specification and the destination airport;
        /// ShouldSIDTabBeEnabled reads the specification only after this passes.
        /// </summary>
        private bool IsViewmodelValid()
        {
            return RouteDataController != null &&
               RouteDataController.FlightSpecification != null &&
               RouteDataController.DestinationAirport != null;

        }

        /// <summary>
        /// Joins remarks with Environment.NewLine. A null or empty start returns the new remark
        /// alone, so the first remark has no leading line break.
        /// </summary>
        private string AppendAvailabilityRemarks(string remarks, string remarksToAppend)
        {
            if (string.IsNullOrEmpty(remarks))
            {
                return remarksToAppend;
            }

            return string.Format("{0}{1}{2}", remarks, Environment.NewLine, remarksToAppend);
        }

        /// <summary>
        /// Builds the parent's calculation specification from the current runways, with empty
        /// strings standing in when no runway is chosen.
        /// </summary>
        private IESIDSTARCalculationSpecification GetSidStarCalculationSpecification()
        {
            string departureRunwayIdentifier = this.RouteDataController.DepartureRunway == null ? string.Empty : this.RouteDataController.DepartureRunway.Identifier;
            string destinationRunwayIdentifier = this.RouteDataController.DestinationRunway == null ? string.Empty : this.RouteDataController.DestinationRunway.Identifier;

            return Parent.GetSidStarCalculationSpecification(departureRunwayIdentifier, destinationRunwayIdentifier);
        }

        private AirportWeatherManager m_AirportWeatherManagerInstance;
        /// <summary>
        /// Created on first access from AirportWeatherManager.GetInstance and reused afterwards.
        /// </summary>
        protected AirportWeatherManager AirportWeatherManagerInstance
        {
            get
            {
                if (this.m_AirportWeatherManagerInstance == null)
                {
                    this.m_AirportWeatherManagerInstance = AirportWeatherManager.GetInstance();
                }

                return this.m_AirportWeatherManagerInstance;
            }
        }

        /// <summary>
        /// Raises PropertyChanged for all Sid/Star related properties. Added as convenience method to remove duplication
        /// </summary>
        public void RaiseAllSidStarPropertyChanged()
        {
            // Derived flags and texts are raised together with the selections, because they are
            // computed from them and carry no change notices of their own.
            RaisePropertyChanged(() => SelectedSID);
            RaisePropertyChanged(() => AdditionalSIDDistanceText);
            RaisePropertyChanged(() => IsSIDSelected);
            RaisePropertyChanged(() => IsNOSIDSelected);
            RaisePropertyChanged(() => IsSelectedProcedureMissedApproach);

            RaisePropertyChanged(() => SelectedSTAR);
            RaisePropertyChanged(() => SelectedSTARDistance);
            RaisePropertyChanged(() => AdditionalSTARDistanceText);
            RaisePropertyChanged(() => IsSTARSelected);
            RaisePropertyChanged(() => IsNOSTARSelected);

            RaisePropertyChanged(() => SelectedApproach);
            RaisePropertyChanged(() => IsApproachSelected);
            RaisePropertyChanged(() => IsNOAPPROACHSelected);
        }

        #endregion Utility functions

        #region Commands
        #region EndSelection

        private RelayCommand m_EndProcedureSelectionCommand;
        /// <summary>
        /// Created once on first access; it can always execute and hands the end action to the
        /// parent.
        /// </summary>
        public RelayCommand EndProcedureSelectionCommand
        {
            get
            {
                if (this.m_EndProcedureSelectionCommand == null)
                {
                    this.m_EndProcedureSelectionCommand = new RelayCommand(this.EndProcedureSelection, this.EndProcedureSelection_CanExecute);
                }
                return this.m_EndProcedureSelectionCommand;
            }
        }

        private void EndProcedureSelection()
        {
            Parent.EndProcedureSelection();
        }

        private bool EndProcedureSelection_CanExecute()
        {
            return true;
        }

        #endregion

        #region CancelSelection

        private RelayCommand m_CancelProcedureSelectionCommand;
        /// <summary>
        /// Created once on first access; it can always execute and hands the cancel action to the
        /// parent.
        /// </summary>
        public RelayCommand CancelProcedureSelectionCommand
        {
            get
            {
                if (this.m_CancelProcedureSelectionCommand == null)
                {
                    this.m_CancelProcedureSelectionCommand = new RelayCommand(this.CancelProcedureSelection, this.CancelProcedureSelection_CanExecute);
                }
                return this.m_CancelProcedureSelectionCommand;
            }
        }

        private void CancelProcedureSelection()
        {
            Parent.CancelProcedureSelection();
        }

        private bool CancelProcedureSelection_CanExecute()
        {
            return true;
        }

        #endregion
        #endregion

        #region Cleanup
        /// <summary>
        /// Empties and drops the SID and STAR collections; AvailableSIDs and AvailableSTARs read
        /// null until a refresh recreates them.
        /// </summary>
        public override void Cleanup()
        {
            if (m_AvailableSIDs != null)
            {
                m_AvailableSIDs.Clear();
                m_AvailableSIDs = null;
            }
            if (m_AvailableSTARs != null)
            {
                m_AvailableSTARs.Clear();
                m_AvailableSTARs = null;
            }
        }

        #endregion

        /// <summary>
        /// Availability is cached before RefreshSIDs, whose missed approaches read it. STARs are
        /// rebuilt before approaches, and the approach list follows the current SelectedSTAR, since
        /// refreshing STARs does not change the selection.
        /// </summary>
        public void RefreshAll()
        {
            this.RefreshSIDSTARAvailability();

            this.RefreshSIDs();
            this.RefreshSTARs();
            this.RefreshApproaches();
        }
    

        public int ToolTipShowDuration => 60000;
    }
}
