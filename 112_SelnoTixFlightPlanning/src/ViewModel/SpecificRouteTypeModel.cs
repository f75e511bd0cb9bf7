/*
 * Keeps the candidate routes for one leg of a flight and the user's work on them: fetching and
 * dropping routes by route-type flags, adding routes from the data controller, selecting, editing,
 * saving, validating, comparing and choosing SID, STAR and approach procedures. The list is held
 * in an immutable field that is replaced only through UpdateAvailableRoutes, which also raises the
 * notifications the grid binds to. Routes arrive through AddRoutes and through controller events
 * (RouteChanged, RouteRunwaysChanged, route-compare start and end). Selection flows out through
 * SelectRoute to the parent RouteViewModel and, via AfterRouteSelected, into the flight
 * specification's runways, flight rules and alternate missed approaches. The concrete type of the
 * route data controller decides which leg an instance serves, and several operations are posted to
 * the UI dispatcher, so they run after the calling code has returned.
 */
using AS.WPF;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Configuration;
using System.Linq;
using System.Windows;
using System.Windows.Input;


using SelnoTix.Business.Configuration.Model;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Validation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.FlightPlanning.EventArguments;
using SelnoTix.FlightPlanning.ViewModel.Map;
using SelnoTix.FlightPlanning.ViewModel.SIDSTAR;
using SelnoTix.FlightPlanningViewBaseClasses.Messages;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;

using CErrorController;

using ConfigurationUtilities;

using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Threading;

using Infrastructure.Utility;

using NavLookup;

using ASRoute = SelnoTix.Domain.ASRoute;
using FlightPlanValidationAndRouteAssistanceServiceReference = SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using WindowState = Microsoft.Windows.Controls.WindowState;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// One instance serves one route data controller. GetSpecificRoutetype() turns that
    /// controller's concrete type into the leg kind, and routes passed through AddRoutes or
    /// UpdateRunwaysFromFlightRoute are tagged with it.
    /// </summary>
    public class SpecificRouteTypeModel : ASViewModelBase
    {
        /// <summary>
        /// Starts as Empty rather than null. Each change builds a new list and swaps the reference,
        /// so a binding or loop that already holds the old list keeps a consistent snapshot while
        /// the new one is published.
        /// </summary>
        private ImmutableList<EFlightRoute> m_AvailableRoutes = ImmutableList<EFlightRoute>.Empty;
        private readonly object m_AirportRunwaySelections_LockObject = new object();

        /// <summary>
        /// Handed to the keyboard listener in initCommands together with this view model when the
        /// Ctrl shortcuts are registered.
        /// </summary>
        private IModule m_module;
        private NavigationManager m_NavManager;
        private NavigationHandler m_NavHandler;
        /// <summary>
        /// Set when the risk-assessment message is sent, and cleared in the callback's finally
        /// block or when sending throws. While it is set, LaunchRiskAssessment_CanExecute returns
        /// false, which blocks a second launch.
        /// </summary>
        private bool m_IsRiskAssessmentInProgress;
        /// <summary>
        /// Incremented once per route accepted into the loop in AddRoutes and never reset, not even
        /// when the list is cleared. RouteNumber values therefore keep rising for the lifetime of
        /// this instance.
        /// </summary>
        private int m_RouteCount;

        /// <summary>
        /// Raised with null event args once ShowSaveRouteWindow has filled the save fields and
        /// opened the window. Cleanup sets it to null.
        /// </summary>
        public event EventHandler SaveRouteRequestReceived;
        /// <summary>
        /// Raised with null event args right after a route type is added or removed, before the
        /// queued refresh or removal for that type has run.
        /// </summary>
        public event EventHandler SelectedRouteTypesChanged;

        public ICommand CommandShowPopupChangeFlightLevel { get; set; }

        /// <summary>
        /// Receives selection notifications, draft-route drawing, validation requests and alternate
        /// departure-procedure updates. Cleanup sets it to null.
        /// </summary>
        public RouteViewModel Parent { get; set; }
        /// <summary>
        /// Source of the controller-side selection (FlightSelectedRoute), the airports, runways,
        /// flight level and route-type flags that this view model reads and writes.
        /// </summary>
        public CRouteDataController RouteDataController { get; set; }
        /// <summary>
        /// The SpecificRouteType Constructor
        /// </summary>
        /// <param name="parent">The RouteViewModel that this SpecificRouteType Model belongs to</param>
        /// <param name="controller">The CRouteDataController for calculating Routes, and Flight information</param>
        /// <param name="module">Route Module</param>
        public SpecificRouteTypeModel(RouteViewModel parent, CRouteDataController controller, IModule module)
        {
            Parent = parent;
            this.RouteDataController = controller;

            this.m_module = module;

            // First lookup service for the controller's departure time. The NavLookUpService
            // getter replaces it later if it stops being valid for the current departure time.
            m_NavLookupService = NavLookupService.Instance(controller.DepartureTime, RouteDataController.FlightDataController.User);
            m_NavManager = NavigationDataManagerAccessor.Instance(controller.DepartureTime, false);
            m_NavHandler = m_NavManager.NavigationHandler;
            // Used as a set of running route-compare Guids (key and value are the same). It is
            // created here because the field has no initializer.
            m_RouteCompareGuidCollection = new Dictionary<Guid, Guid>();

            // Must run before the preselection block below, which calls
            // SaveRouteCommand.RaiseCanExecuteChanged(). SelectRoute also reaches
            // AfterRouteSelected, which reads the commands.
            initCommands();

            // Adopts a route the controller already has selected, but only when that route has
            // both airports set. FlightSelectedRoute reads RouteDataController.SelectedRoute.
            if (FlightSelectedRoute != null && FlightSelectedRoute.DepartureAirport != null && FlightSelectedRoute.DestinationAirport != null)
            {
                SelectedRoute = FlightSelectedRoute;

                var customRoute = FlightSelectedRoute as ECustomFlightRoute;
                if (customRoute != null && customRoute.OriginalRoute != null && customRoute.OriginalRoute is ECompanyFlightRoute)
                {
                    SelectedRoute = customRoute;
                }


                // The preselected route goes straight into the list, bypassing AddRoutes. It
                // therefore gets no RouteNumber, no leg tag, no ATC resolving, no validation and
                // no CalculatedATCRouteChanged handler.
                var newAvailableRoutes = AvailableRoutes.Add(SelectedRoute);
                UpdateAvailableRoutes(newAvailableRoutes);


                // Forwards the selection to the parent and runs AfterRouteSelected, which pushes
                // runways, flight rules and missed approaches into the flight specification.
                SelectRoute(SelectedRoute);

                SaveRouteCommand.RaiseCanExecuteChanged();
            }

            // Empty lists instead of null, so map bindings always have a sequence to read from the
            // start.
            SIDPoints = new List<ASMapLine>();
            STARPoints = new List<ASMapLine>();
            // These handlers are attached only after the preselection above. Any RouteChanged or
            // compare event raised during that selection is therefore not handled by this
            // instance.
            controller.RouteChanged += controller_RouteChanged;
            controller.FlightDataController.RouteCompareInProgress += Controller_RouteCompareInProgress;
            controller.FlightDataController.RouteCompareCompleted += Controller_RouteCompareCompleted;
            parent.m_ShowAllRouteTypesEvent += ShowAllRouteTypesChanged;
            controller.RouteRunwaysChanged += Controller_RouteRunwaysChanged;

        }

        /// <summary>
        /// Returns false while IgnoreRouteSelection is set, which disables the flight-level popup
        /// for every route.
        /// </summary>
        private bool CommandShowPopupChangeFlightLevel_CanExecute(EFlightRoute arg)
        {
            if (this.IgnoreRouteSelection == true)
                return false;
            else
                return true;
        }
        /// <summary>
        /// Wraps this view model and the route in event args and lets the flight data controller
        /// raise the popup event. The popup's result comes back through SetFlighLevel.
        /// </summary>
        public void CommandShowPopupChangeFlightLevel_Execute(SpecificRouteTypeModel specificRouteTypeModel, EFlightRoute route)
        {

            ShowPopupChangeFlightLevel_EventArgs a = new ShowPopupChangeFlightLevel_EventArgs();

            a.RouteViewModel = this;
            a.Route = route;

            this.Parent.FlightDataController.RaiseShowPopupChangeFlightLevel(this, a);
        }


        /// <summary>
        /// For the controller's selected route, the level is written to both the route and the
        /// controller. For any other route, that route is selected first and the level is then
        /// written only to FlightSelectedRoute, whatever the controller reports after the
        /// selection.
        /// </summary>
        public void SetFlighLevel(int flightLevel, EFlightRoute route)
        {

            if (route == FlightSelectedRoute)
            {
                FlightSelectedRoute.FlightLevel = flightLevel;
                this.RouteDataController.SetFlightlevel(flightLevel);
            }
            else
            {
                // The selection passes through null first. Both calls reach Parent.OnSelectRoute,
                // but only the second runs AfterRouteSelected, because SelectRoute skips it for
                // null.
                SelectRoute(null);
                SelectRoute(route);
                FlightSelectedRoute.FlightLevel = flightLevel;
            }

        }

        /// <summary>
        /// Builds an ascending sort on the column name taken from the user's feature configuration.
        /// The direction is fixed; only the column comes from configuration.
        /// </summary>
        private SortDescription GetDefaultSortDescriptor(ASInterfaces.UserInterfaces.IUser user)
        {
            var sortColumnName = ConfigurationHelper.GetConfiguration(user).Features.SelectedRouteViewColumnName;

            return new SortDescription(sortColumnName, ListSortDirection.Ascending);
        }

        /// <summary>
        /// Runs when the controller's runways change. It re-checks the procedures of this view's
        /// SelectedRoute, not FlightSelectedRoute, and for the destination leg it also has the
        /// parent re-check the alternate routes' departure procedures.
        /// </summary>
        private void Controller_RouteRunwaysChanged(object sender, EventArgs e)
        {
            this.UpdateProceduresForRoute(this.SelectedRoute);

            if (this.RouteDataController is CDestinationRouteDataController)
            {
                Parent.UpdateAlternateRoutesDepartureProcedure();
            }
        }

        /// <summary>
        /// This and the three wrappers below use ?., but the SelectProcedureViewModel getter
        /// creates the model on demand, so the call always goes through.
        /// </summary>
        private void RefreshSIDs()
        {
            this.SelectProcedureViewModel?.RefreshSIDs();
        }

        private void RefreshSTARs()
        {
            this.SelectProcedureViewModel?.RefreshSTARs();
        }

        private void RefreshApproaches()
        {
            SelectProcedureViewModel?.RefreshApproaches();
        }

        private void RaiseAllSidStarPropertyChanged()
        {
            SelectProcedureViewModel?.RaiseAllSidStarPropertyChanged();
        }

        /// <summary>
        /// SID and STAR are re-checked independently. The approach is re-checked on its own only
        /// when there is no STAR, because UpdateFlightRouteSTAR already picks an approach after a
        /// STAR rebuild. The property-changed notifications are raised once at the end, whatever
        /// changed.
        /// </summary>
        private void UpdateProceduresForRoute(EFlightRoute route)
        {
            if (route == null)
            {
                return;
            }

            if (route.SID != null)
            {
                UpdateFlightRouteSID(route);
            }

            if (route.STAR != null)
            {
                UpdateFlightRouteSTAR(route);
            }

            if (route.STAR == null && route.Approach != null)
            {
                UpdateFlightRouteApproach(route);
            }

            RaiseAllSidStarPropertyChanged();
        }

        /// <summary>
        /// Keeps a route's SID on the controller's departure runway. Nothing happens for a null
        /// route, a route without a SID, or when no departure runway is set.
        /// </summary>
        private void UpdateFlightRouteSID(EFlightRoute route)
        {
            if (route == null)
            {
                return;
            }

            if (route.SID == null)
            {
                return;
            }

            // Example: the SID is built for runway 09 while the controller now has runway 27.
            // UpdateATCRouteItems is called with the departure runway and a null destination
            // runway, then the SID list is refreshed.
            if (RouteDataController.DepartureRunway != null && route.SID.RunwayIdentifier != RouteDataController.DepartureRunway.Identifier)
            {
                RouteDataController.FlightRouteController.UpdateATCRouteItems(route, RouteDataController.DepartureRunway, null);
                RefreshSIDs();
            }
        }

        /// <summary>
        /// Same as UpdateFlightRouteSID for the arrival side: only a STAR whose runway differs from
        /// the controller's destination runway causes a rebuild.
        /// </summary>
        private void UpdateFlightRouteSTAR(EFlightRoute route)
        {
            if (route == null)
            {
                return;
            }

            if (route.STAR == null)
            {
                return;
            }

            // The rebuild passes a null departure runway, so only the arrival part of the ATC
            // route is recalculated.
            if (RouteDataController.DestinationRunway != null && route.STAR.RunwayIdentifier != RouteDataController.DestinationRunway.Identifier)
            {
                RouteDataController.FlightRouteController.UpdateATCRouteItems(route, null, RouteDataController.DestinationRunway);
                RefreshSTARs();

                // User may not have selected an approach. Update as NM doesn't require Approach.
                if (route.STAR != null && route.Approach == null)
                {
                    // The rebuild may have removed the STAR, which is why route.STAR is checked
                    // again before an approach is chosen for it.
                    RouteDataController.FlightRouteController.UpdateRouteApproach(route);
                }
            }
        }

        /// <summary>
        /// Used for routes with an approach but no STAR. No procedure list is refreshed here;
        /// UpdateProceduresForRoute raises the property changes afterwards.
        /// </summary>
        private void UpdateFlightRouteApproach(EFlightRoute route)
        {
            if (route == null)
            {
                return;
            }

            if (route.Approach == null)
            {
                return;
            }
            
            // The route is rebuilt only when a destination runway is set and differs from the
            // approach's runway.
            if (RouteDataController.DestinationRunway != null && route.Approach.RunwayIdentifier != RouteDataController.DestinationRunway.Identifier)
            {
                RouteDataController.FlightRouteController.UpdateATCRouteItems(route, null, RouteDataController.DestinationRunway);
            }
        }

        /// <summary>
        /// Property for indicating the Route Types that are unselected.  used for the RouteTypeSelector combobox.
        /// </summary>
        public IList<RouteTypeFlags> UnSelectedRouteTypes
        {
            get
            {
                // Lists every enum value that is not fully contained in the controller's flags.
                // HasFlag(None) is always true, so None never shows here. CompanyRoute and
                // AIRACRoutes are also never offered. Example: flags A|B makes every other value,
                // minus those two, addable.
                var allTypes = Enum.GetValues(typeof(RouteTypeFlags)).Cast<Enum>()
                                            .Where(m => !RouteDataController.RouteTypeFlags.HasFlag(m))
                                            .Cast<RouteTypeFlags>().Where(x => x != RouteTypeFlags.None && x != RouteTypeFlags.CompanyRoute && x != RouteTypeFlags.AIRACRoutes).ToList();

                return allTypes;
            }
        }

        /// <summary>
        /// Property to indicate which RouteTypes are currently selected.  used for the RouteTypeSelector combobox.
        /// </summary>
        public IList<RouteTypeFlags> SelectedRouteTypes
        {
            get
            {
                // The mirror of UnSelectedRouteTypes, with a different exclusion list. SavedRoute
                // can be offered for adding but is never listed as selected, while AIRACRoutes can
                // be listed as selected but is never offered.
                var allTypes = Enum.GetValues(typeof(RouteTypeFlags)).Cast<Enum>()
                                            .Where(m => RouteDataController.RouteTypeFlags.HasFlag(m))
                                            .Cast<RouteTypeFlags>().Where(x => x != RouteTypeFlags.None && x != RouteTypeFlags.SavedRoute && x != RouteTypeFlags.CompanyRoute).ToList()
                    ;
                return allTypes;
            }
        }

        /// <summary>
        /// Sets the Selected Route Type by adding the new type to the currently selected ones.  Reloads all routes with this new type
        /// Converts a string value to the selected route type.  used for the RouteTypeSelector combobox.
        /// </summary>
        public string SelectedRouteType
        {
            // The getter returns a fixed prompt, so the combobox always shows that text instead of
            // a chosen item. The setter parses the chosen name ignoring case; a null or unparsable
            // value is ignored.
            get { return "Add Route Source"; }
            set
            {
                if (value == null)
                    return;

                RouteTypeFlags type;
                if (!Enum.TryParse(value, true, out type))
                {
                    return;
                }

                // Example: flags A and the value "b" parse to B, so the flags become A|B. A type
                // that is already set leaves the flags unchanged, but a refresh is still queued.
                RouteDataController.RouteTypeFlags |= type;

                RaisePropertyChanged(() => UnSelectedRouteTypes);
                RaisePropertyChanged(() => SelectedRouteTypes);

                // The refresh for the new type is queued on the UI dispatcher. It therefore runs
                // after this setter returns and after SelectedRouteTypesChanged has been raised.
                DispatcherHelper.UIDispatcher.BeginInvoke(
                    (Action)(() =>
                    {
                        RouteDataController.ForceRouteRefresh(type);
                    }));
                RaiseSelectedRouteTypesChangedEvent();
            }
        }

        private GalaSoft.MvvmLight.Command.RelayCommand<string> removeSelectedRouteTypeCommand = null;
        public GalaSoft.MvvmLight.Command.RelayCommand<string> RemoveSelectedRouteTypeCommand
        {
            get
            {
                // Created once on first read and then reused. The command parameter is the
                // route-type name, which is handed to RemoveRouteType.
                return removeSelectedRouteTypeCommand ??
                    (removeSelectedRouteTypeCommand = new GalaSoft.MvvmLight.Command.RelayCommand<string>(
                            value => RemoveRouteType(value)
                    ));
            }
        }

        RelayCommand<EFlightRoute> _selectRouteCommand;
        public RelayCommand<EFlightRoute> SelectRouteCommand
        {
            get
            {
                // Created lazily. Only a null route disables it; IgnoreRouteSelection is not
                // consulted here.
                return _selectRouteCommand
                    ?? (_selectRouteCommand = new RelayCommand<EFlightRoute>(
                                                       route => SelectRoute(route),
                                                       route => SelectRoute_CanExecute(route)));
            }
        }

        /// <summary>
        /// Removes a certain route type value from the SelectedRouteTypes
        /// </summary>
        /// <param name="value"></param>
        private void RemoveRouteType(string value)
        {
            // An unparsable name leaves the flags and the list untouched and raises no event.
            RouteTypeFlags type;
            if (!Enum.TryParse(value, true, out type))
            {
                return;
            }

            // Clears exactly the bits of the parsed type. Example: A|B minus B gives A; removing a
            // type that is not set changes nothing.
            RouteDataController.RouteTypeFlags &= ~type;

            RaisePropertyChanged(() => UnSelectedRouteTypes);
            RaisePropertyChanged(() => SelectedRouteTypes);

            // RemoveRoutes queues its own work again, so the routes are actually removed two
            // dispatcher turns after this call, well after the event below has been raised.
            DispatcherHelper.UIDispatcher.BeginInvoke(
                (Action)(() =>
                {
                    this.RemoveRoutes(type);

                }));
            RaiseSelectedRouteTypesChangedEvent();
        }

        /// <summary>
        /// Method called whenever the showallroutetypes flag changes
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e">Reload Routes.  This is ment for situation when there is no airport to pull routes</param>
        private void ShowAllRouteTypesChanged(object sender, EventArgs e)
        {
            // The sender carries a property name as a string rather than an object. Only the
            // ShowAllTypesOfCompanyRoutes name is relayed as a property change; any other sender
            // is ignored and no routes are reloaded here.
            if (sender != null)
            {
                var sender_propName = sender as string;
                if (!String.IsNullOrEmpty(sender_propName))
                {
                    if (sender_propName == PropertyNameHelper.GetClassAndPropertyName<RouteViewModel, bool>(t => t.ShowAllTypesOfCompanyRoutes))
                    {
                        RaisePropertyChanged(() => ShowAllTypesOfCompanyRoutes);
                    }
                }

            }
        }

        private void controller_RouteChanged(object sender, RouteChangedEventArgs args)
        {
            // Raised before the sender check, so the binding re-reads SelectedRoute even when the
            // method returns early below.
            RaisePropertyChanged(() => SelectedRoute);

            if (sender == null || sender != RouteDataController)
            {
                return;
            }
            

            // A route in the args is adopted as this view's selection, which redraws the draft
            // route. If it is already selected, only the procedure lists are refreshed. Without a
            // route, the flight rules are derived from the current SelectedRoute.
            if (args != null && args.Route != null)
            {
                // Update route to internal selection
                EFlightRoute route = args.Route;
                if (this.SelectedRoute != route)
                {
                    this.SelectedRoute = route;
                }
                else
                {
                    RefreshSIDSTARs();
                }
            }
            else
            {
                UpdateFlightRulesForFlight(SelectedRoute);
                RefreshSIDSTARs();
            }

            IEFlightSpecification flightSpecification = RouteDataController.FlightSpecification;
            // A VFR-then-IFR flight whose selected route does not contain the " IFR" substring
            // gets its ATC route rebuilt. The rebuild uses the flight log's calculated ATC route,
            // formatted by the flight rule, with the current runway-based SID/STAR specification.
            if (flightSpecification != null && flightSpecification.FlightRules is SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules.VFRThenIFRFlightRule
                && this.SelectedRoute != null && !this.SelectedRoute.ATCRoute.Contains(" IFR"))
            {
                var fpl = RouteDataController.FlightDataController.FlightLog;
                string atcRoute = flightSpecification.FlightRules.FormatATCRoute(fpl.CalculatedATCRoute);
                RouteDataController.FlightRouteController.UpdateATCRouteItems(SelectedRoute, atcRoute, GetSidStarCalculationSpecification(), false);
            }

            // Only PDP controllers mark the parent's PDP result as outdated.
            if (sender is CPDPRouteDataController)
            {
                NotifyPDPRouteHasChanged();
            }
        }

        /// <summary>
        /// The Guid is registered before the load indicator starts. The load name is
        /// "ROUTE_COMPARE_RUNNING" plus "_" and the Guid, or just the base name for Guid.Empty,
        /// which Controller_RouteCompareCompleted builds the same way so LoadEnded matches.
        /// </summary>
        private void Controller_RouteCompareInProgress(object sender, RouteCompareEventArgs args)
        {
            IsRouteCompareInProgress = true;
            RegisterRouteCompareProcess(args.Guid);
            string processName = RouteCompareRunning;

            // Example: a run with Guid g gets the load name ROUTE_COMPARE_RUNNING_g, so two
            // parallel compares show as two separate loads.
            if (args != null && args.Guid != Guid.Empty)
            {
                processName = processName + "_" + args.Guid.ToString();
            }

            ASLoadHelper.StartManualIndeterminateLoad(processName, Strings.SpecificRouteTypeViewModel_ROUTE_COMPARE_RUNNING, this.Parent.FlightDataController.FlightSpec.Gufi);
        }

        /// <summary>
        /// IsRouteCompareInProgress is cleared on any completion, while the AvailableRoutes
        /// notification waits until the last registered run has ended.
        /// </summary>
        private void Controller_RouteCompareCompleted(object sender, RouteCompareEventArgs args)
        {
            IsRouteCompareInProgress = false;
            UnregisterRouteCompareProcess(args.Guid);
            string processName = RouteCompareRunning;

            if (args != null && args.Guid != Guid.Empty)
            {
                processName = processName + "_" + args.Guid.ToString();
            }

            ASLoadHelper.LoadEnded(processName, this.Parent.FlightDataController.FlightSpec.Gufi);

			if(!AreAnyRouteCompareProcessesRunning())
			{
				// Invoke blocks the raising thread until the notification has run on the UI
				// dispatcher. Raising it only when no run is left makes the grid re-read the
				// routes once, after all compare results are in.
				DispatcherHelper.UIDispatcher.Invoke(new Action(() => RaisePropertyChanged(() => this.AvailableRoutes)));
			}
        }

        /// <summary>
        /// Example: runs A and B register, A completes and one run is left, so nothing is
        /// refreshed; B completes, the set is empty and AvailableRoutes is re-announced.
        /// Registering a Guid a second time is ignored.
        /// </summary>
        private void RegisterRouteCompareProcess(Guid guid)
        {
            if (m_RouteCompareGuidCollection.ContainsKey(guid))
            {
                return;
            }

            lock (m_RouteCompareGuidCollection_LockObject)
            {
                m_RouteCompareGuidCollection.Add(guid, guid);
            }
        }

        /// <summary>
        /// An unknown Guid is ignored, so a completion without a matching start leaves the set
        /// unchanged.
        /// </summary>
        private void UnregisterRouteCompareProcess(Guid guid)
        {
            if (!m_RouteCompareGuidCollection.ContainsKey(guid))
            {
                return;
            }

            lock (m_RouteCompareGuidCollection_LockObject)
            {
                m_RouteCompareGuidCollection.Remove(guid);
            }
        }

        /// <summary>
        /// The count is read under the same lock that guards Add and Remove.
        /// </summary>
        private bool AreAnyRouteCompareProcessesRunning()
        {
            lock (m_RouteCompareGuidCollection_LockObject)
            {
                return m_RouteCompareGuidCollection.Any();
            }
        }
        /// <summary>
        /// Removes all routes from the RouteCollections that meet the selected type flag
        /// </summary>
        /// <param name="routeType">Types of Route to Remove from the routes</param>
        public void RemoveRoutes(RouteTypeFlags routeType)
        {
            // The whole body is queued on the UI dispatcher. Routes with a null RouteSource are
            // always kept, and a route is removed only when all of its source type's bits lie
            // within routeType.
            DispatcherHelper.UIDispatcher.BeginInvoke(
                (Action)(() =>
                {
                    if (AvailableRoutes == null)
                        return;

                    var oldRouteSet = new List<EFlightRoute>();

                    ImmutableList<EFlightRoute> newAvailableRoutes;

                    foreach (var route in this.AvailableRoutes)
                    {
                        // The controller's selected route is kept whatever its source, as long as
                        // both of its airports match the controller's airports by identifier,
                        // ignoring case.
                        if (route == this.FlightSelectedRoute && string.Equals(route.DepartureAirport.Airport.Identifier, this.RouteDataController.DepartureAirport.Identifier, StringComparison.OrdinalIgnoreCase) && string.Equals(route.DestinationAirport.Airport.Identifier, this.RouteDataController.DestinationAirport.Identifier, StringComparison.OrdinalIgnoreCase))
                        {
                            //No Logic needed, maintain route!
                        }
                        else
                        {
                            if (route.RouteSource != null && routeType.HasFlag(route.RouteSource.RouteType))
                            {
                                oldRouteSet.Add(route);
                            }
                        }

                    }

                    // RemoveRange drops the collected routes by equality, and
                    // UpdateAvailableRoutes publishes the result. No CalculatedATCRouteChanged
                    // handlers are detached here.
                    newAvailableRoutes = AvailableRoutes.RemoveRange(oldRouteSet);

                    UpdateAvailableRoutes(newAvailableRoutes);
                }));
        }

        /// <summary>
        /// ClearRoutes only queues its work, so inside this callback ForceRouteRefresh(false) is
        /// called before the clearing actually runs.
        /// </summary>
        private void ReloadAllRoutes()
        {
            DispatcherHelper.UIDispatcher.BeginInvoke(
                (Action)(() =>
                {
                    ClearRoutes();
                    RouteDataController.ForceRouteRefresh(false);
                }));
        }

        /// <summary>
        /// Runs at once, unlike ClearRoutes. The selection is cleared first, then the list is
        /// replaced by Empty; route event handlers stay attached.
        /// </summary>
        public void ClearSelectedAndAvailableRoutes()
        {
            SelectRoute(null);
            UpdateAvailableRoutes(ImmutableList<EFlightRoute>.Empty);
        }

        /// <summary>
        /// Rebuilds the list on the UI dispatcher. With clearCustoms every route goes. Otherwise
        /// only custom and fast-routing routes survive, plus the controller's selected route if it
        /// still belongs to the controller's current airports.
        /// </summary>
        public void ClearRoutes(bool clearCustoms = false)
        {
            DispatcherHelper.UIDispatcher.BeginInvoke(
                (Action)(() =>
                {

                    if (AvailableRoutes == null)
                        return;

                    // Returns before the map-visualisation cleanup below, so the removed routes
                    // are not taken off the map on this path.
                    if (clearCustoms)
                    {
                        UpdateAvailableRoutes(ImmutableList<EFlightRoute>.Empty);
                        return;
                    }

                    // Example: with company X (selected, current airports), custom Y and
                    // fast-routing Z, all three stay. If X belonged to an earlier airport pair, X
                    // is dropped. Here the airports are compared with ==, not by identifier.
                    var oldRouteSet = AvailableRoutes.Where(r => r != null && ((r.RouteSource != null && (r.RouteSource.Equals(ERouteSource.CustomRouteSource) || r.RouteSource.Equals(FastroutingGenerator.RouteSource))) || (r == FlightSelectedRoute && r.DepartureAirport != null && r.DestinationAirport != null && r.DepartureAirport.Airport == RouteDataController.DepartureAirport && r.DestinationAirport.Airport == RouteDataController.DestinationAirport))).ToList();

                    //Cleanup here for removing routes from Visualistation and Tester GUI as there are some old routes that are cached!
                    foreach (var removeRoute in AvailableRoutes.Except(oldRouteSet))
                    {
                        // A dropped route that is still the controller's selection is deselected
                        // before it leaves the map visualisation.
                        if (removeRoute == FlightSelectedRoute)
                        {
                            SelectRoute(null);
                        }
                        this.Parent.FlightDataController.RemoveRouteFromMapVisualisationRoutes(removeRoute);
                    }

                    foreach (var route in oldRouteSet)
                    {
                        // A kept route whose level differs from the controller's gets a fresh
                        // validation state, so results obtained for the old level are not shown
                        // for the new one. Every kept route then takes the controller's level.
                        if (route.FlightLevel != RouteDataController.Flightlevel)
                        {
                            route.ValidationState = new ERouteValidationState();
                        }
                        route.FlightLevel = RouteDataController.Flightlevel;
                    }

                    // A fresh list from the kept routes, in their previous order.
                    var newAvailableRoutes = ImmutableList<EFlightRoute>.Empty.AddRange(oldRouteSet);
                    UpdateAvailableRoutes(newAvailableRoutes);
                }));
        }


        public RelayCommand FetchRoutesCommand { get; set; }
        public RelayCommand StartRouteCompareCommand { get; set; }

        /// <summary>
        /// Compares every route in the current list. The flag tells the flight data controller
        /// whether this is the destination leg.
        /// </summary>
        private void StartRouteCompareCommand_Execute()
        {
            this.RouteDataController.FlightDataController.CompareRoutesAsync(AvailableRoutes, this.RouteDataController is CDestinationRouteDataController);
        }

        /// <summary>
        /// Enabled for a complete view model on a flight that is not a reclearance flight. Unlike
        /// Fetch, PDP controllers and running downloads do not disable it.
        /// </summary>
        private bool StartRouteCompareCommand_CanExecute()
        {
            if (IsViewmodelValid() == false)
                return false;

            if (this.RouteDataController.FlightSpecification.IsReclearenceFlight)
                return false;

            return true;
        }

        /// <summary>
        /// Like ReloadAllRoutes, but refreshing with true. ClearRoutes queues its own work, so
        /// ForceRouteRefresh runs before the clear does.
        /// </summary>
        private void FetchRoutesCommand_Execute()
        {
            DispatcherHelper.UIDispatcher.BeginInvoke(
                (Action)(() =>
                {
                    ClearRoutes();
                    RouteDataController.ForceRouteRefresh(true);
                }));
        }

        /// <summary>
        /// Disabled for an incomplete view model, reclearance flights, PDP controllers, a running
        /// download, or when no route-type flag is set. The IsRouteDownloadInProgress setter
        /// re-queries this.
        /// </summary>
        private bool FetchRoutesCommand_CanExecute()
        {
            if (IsViewmodelValid() == false)
                return false;

            if (this.RouteDataController.FlightSpecification.IsReclearenceFlight)
                return false;

            if (this.RouteDataController is CPDPRouteDataController)
                return false;

            if (IsRouteDownloadInProgress)
                return false;

            if (RouteDataController.RouteTypeFlags == RouteTypeFlags.None)
                return false;

            return true;
        }

        /// <summary>
        /// Creates every command before anything can raise CanExecuteChanged on them. It then
        /// registers Ctrl+R, F, S, N and G for this view model and module, handing over the command
        /// objects as they exist now.
        /// </summary>
        private void initCommands()
        {
            // No CanExecute, so validation is offered for any route, including null.
            ValidateRouteCommand = new RelayCommand<EFlightRoute>(r => ValidateRoute(r));

            GenerateFastRoutingRouteCommand = new RelayCommand(GenerateFastRoutingRoutes, GenerateFastRoutingRoutes_CanExecute);
            EditRouteCommand = new RelayCommand<EFlightRoute>(EditRoute);
            EditSelectedRouteCommand = new RelayCommand(EditSelectedRoute, EditSelectedRoute_CanExecute);
            VisualizeRouteCommand = new RelayCommand<EFlightRoute>(VisualizeRoute, VisualizeRoute_CanExecute);
            SaveRouteCommand = new RelayCommand<EFlightRoute>(ShowSaveRouteWindow, SaveRouteCommand_CanExecute);
            SaveRouteWithTypeAndVariantCommand = new RelayCommand(SaveRouteWithTypeAndVariant, CanSaveRouteWithTypeAndVariant);
            CancelSaveRouteCommand = new RelayCommand(CancelSaveRoute, CanCancelSaveRoute);
            CreateNewRouteCommand = new RelayCommand(CreateCustomRoute, CreateNewRouteCommand_CanExecute);

            FetchRoutesCommand = new RelayCommand(FetchRoutesCommand_Execute, FetchRoutesCommand_CanExecute);
            StartRouteCompareCommand = new RelayCommand(StartRouteCompareCommand_Execute, StartRouteCompareCommand_CanExecute);

            ToggleShowATCRouteTypeCommand = new RelayCommand<EFlightRoute>(ToggleShowATCRouteType);

            // The route parameter is passed through unchanged; the same CanExecute applies to
            // every route.
            this.CommandShowPopupChangeFlightLevel = new RelayCommand<EFlightRoute>((EFlightRoute route) =>
            {
                this.CommandShowPopupChangeFlightLevel_Execute(this, route);
            }, CommandShowPopupChangeFlightLevel_CanExecute);

            // Only makes the lazily created auto-route panel visible; the routes themselves come
            // from that panel.
            GenerateAutoRoute = new RelayCommand(() =>
                                                    {
                                                        AutoRouteViewModel.AutoRouteVisibility = Visibility.Visible;
                                                    }, GenerateAutoRoute_CanExecute);

            LaunchRiskAssessment = new RelayCommand(LaunchRiskAssessmentWeb, LaunchRiskAssessment_CanExecute);

            SelectSIDSTARCommand = new RelayCommand<EFlightRoute>(ShowSelectSIDSTARWindow, CanShowSelectSIDSTARWindow);

            KeyboardEventListener.Instance.BeginListeningCtrlKey('R', FetchRoutesCommand, this, m_module);
            KeyboardEventListener.Instance.BeginListeningCtrlKey('F', GenerateFastRoutingRouteCommand, this, m_module);
            KeyboardEventListener.Instance.BeginListeningCtrlKey('S', SaveRouteCommand, this, m_module);
            KeyboardEventListener.Instance.BeginListeningCtrlKey('N', CreateNewRouteCommand, this, m_module);
            KeyboardEventListener.Instance.BeginListeningCtrlKey('G', GenerateAutoRoute, this, m_module);
        }

        /// <summary>
        /// The parent runs the validation. Afterwards, a region result that is known and false
        /// opens the validation window; an unknown result (null) or true does nothing.
        /// </summary>
        public void ValidateRoute(EFlightRoute route)
        {
            this.Parent?.ValidateRoute(route, this);

            // If the flight is not valid, open the Route editor window
            if (route.ValidationState.IsRegionValid.HasValue)
            {
                if (!route.ValidationState.IsRegionValid.Value)
                {
                    this.ShowValidationWindow(route);
                }
            }
        }

        private void ShowValidationWindow(EFlightRoute route)
        {
            // Reads the route tester, the DTO and the NM results, fills the validation view model
            // and then opens the window.
            CRouteDataController routeDataController = this.RouteDataController;
            CFlightDataController flightDataController = routeDataController.FlightDataController;
            DateTime departureTime = flightDataController.DepartureTime;
            // The route tester is taken for the most recent navigation data set that is valid at
            // the flight's departure time.
            RouteTester.RouteTester routeTester = RouteTester.RouteTester.Instance(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(departureTime, false));

            // Get the DTO
            SelnoTix.Domain.ServiceInterfaces.Entity.EDTOFlightLog dtoFlightLog = this.GetDtoFlightLog(route, routeDataController);
            // Any missing input makes the DTO null. The reason is logged inside GetDtoFlightLog,
            // and the user only gets a generic error.
            if (dtoFlightLog == null)
            {
                CErrorController.CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.ERROR, "An error occurred getting the ATC FPL string for this flight.", flightDataController?.FlightSpec?.UniqueId);
                return;
            }

            // The ZZZZ settings of the flight specification are copied onto the tester only for
            // the destination leg.
            if (routeDataController is CDestinationRouteDataController)
            {
                EFlightSpecification currentFlightSpecification = flightDataController.FlightSpec;

                routeTester.ShouldZZZZBeUsedAsDepartureAirportDesignator = currentFlightSpecification.ShouldZZZZBeUsedAsDepartureAirportDesignator;
                routeTester.ShouldZZZZBeUsedAsDestinationAirportDesignator = currentFlightSpecification.ShouldZZZZBeUsedAsDestinationAirportDesignator;
            }

            // Generate the ATCFPL using the DTO
            string atcFPL = routeTester.GetATCFPL(flightDataController.User, dtoFlightLog);
            // The ATC flight plan text and the NM errors come from different sources: the text is
            // regenerated now, while the errors are the ones already stored on the route.
            this.RouteValidationViewModel.AtcFlightplan = atcFPL;

            this.RouteValidationViewModel.NMValidationResult = new NMValidationResult()
            {
                ValidationErrors = route.ValidationState.NMValidationErrors,
                InputErrors = route.ValidationState.NMInputErrors
            };

            this.ShowRouteValidationWindow();


        }

        /// <summary>
        /// Get the DtoFlightLog from our Route
        /// </summary>
        private SelnoTix.Domain.ServiceInterfaces.Entity.EDTOFlightLog GetDtoFlightLog(EFlightRoute route, CRouteDataController routeDataController)
        {
            // Checks its inputs in order and returns null at the first missing one, with a debug
            // log: route, controller, flight data controller, specification, ATC route, user,
            // aircraft, then a flight level that must be positive.
            if (route == null)
            {
                s_Log.Debug("GetDtoFlightLog method - Route is not set (null)");
                return null;
            }

            if (routeDataController == null)
            {
                s_Log.Debug("GetDtoFlightLog method - RouteDataController is not set (null)");
                return null;
            }

            CFlightDataController flightDataController = routeDataController.FlightDataController;
            if (flightDataController == null)
            {
                s_Log.Debug("GetDtoFlightLog method - FlightDataController is not set (null)");
                return null;
            }

            EFlightSpecification currentFlightSpecification = flightDataController.FlightSpec;
            if (currentFlightSpecification == null)
            {
                s_Log.Debug("GetDtoFlightLog method - Flight specification is not set (null)");
                return null;
            }

            // The ATC route is built by the validation manager, honouring the specification's
            // UseSpecifiedATCRoutingForFiling setting.
            string atcRoute = MNMFlightValidationManager.Instance().GetATCRoute(currentFlightSpecification, route, currentFlightSpecification.UseSpecifiedATCRoutingForFiling);
            if (string.IsNullOrEmpty(atcRoute))
            {
                s_Log.Debug("GetDtoFlightLog method - ATCRoute is not set (null or empty)");
                return null;
            }

            if (currentFlightSpecification.User == null)
            {
                s_Log.Debug("GetDtoFlightLog method - FlightSpec.User is not set (null)");
                return null;
            }

            if (currentFlightSpecification.Aircraft == null)
            {
                s_Log.Debug("GetDtoFlightLog method - FlightSpec.Aircraft is not set (null)");
                return null;
            }

            // Zero or negative levels are rejected, so a route whose level was never set cannot
            // produce a DTO.
            if (route.FlightLevel <= 0)
            {
                s_Log.Debug("GetDtoFlightLog method - route.Flightlevel is not set (<=0)");
                return null;
            }

            // The slashed form is replaced first. The second call then catches any bare token that
            // is left. In the opposite order "/F999" would turn into "/F400", and the first
            // replacement would never match.
            atcRoute = atcRoute.Replace("/F999", "/N0400F400");
            atcRoute = atcRoute.Replace("F999", "F400");
          
            // Mixes route data (level, distance, time, rules) with controller data (airports,
            // departure time) and the specification's item 18 text.
            var dtoFlightLog = MNMFlightValidationManager.Instance().GetDTOFlightLog(
                currentFlightSpecification,
                route.FlightLevel,
                routeDataController.DepartureAirport,
                routeDataController.DestinationAirport,
                routeDataController.DepartureTime,
                atcRoute,
                currentFlightSpecification.ATCItem18.ToString(),
                route.RouteDistance,
                route.RouteTime,
                route.FlightRules
                );

            if (dtoFlightLog == null)
            {
                s_Log.Debug("GetDtoFlightLog method - Empty result (null) returned from MNMFlightValidationManager.GetDTOFlightLog");
                return null;
            }

            return dtoFlightLog;
        }

        /// <summary>
        /// Only the destination airport is required here; the departure airport is not checked.
        /// </summary>
        private bool IsViewmodelValid()
        {
            return this.RouteDataController != null && this.RouteDataController.FlightSpecification != null && this.RouteDataController.DestinationAirport != null;
        }

        /// <summary>
        /// Creating custom routes is blocked for reclearance flights and for PDP controllers.
        /// </summary>
        private bool CreateNewRouteCommand_CanExecute()
        {
            return IsViewmodelValid() && !RouteDataController.FlightSpecification.IsReclearenceFlight && !(RouteDataController is CPDPRouteDataController);
        }

        /// <summary>
        /// Like CreateNewRouteCommand_CanExecute, but local flights are excluded as well.
        /// </summary>
        private bool GenerateAutoRoute_CanExecute()
        {
            return IsViewmodelValid() && !RouteDataController.FlightSpecification.IsLocalFlight &&
                   !RouteDataController.FlightSpecification.IsReclearenceFlight && !(RouteDataController is CPDPRouteDataController);
        }

        /// <summary>
        /// Requires risk-assessment credentials in the user's configuration, a flight that is
        /// neither local nor reclearance, a non-PDP controller, and a selected route with a
        /// waypoint list.
        /// </summary>
        private bool LaunchRiskAssessment_CanExecute()
        {
            if (m_IsRiskAssessmentInProgress)
                return false;

            if (!IsViewmodelValid())
                return false;

            var userName = ConfigurationHelper.GetConfiguration(RouteDataController.FlightSpecification.User).RiskAssessment.User;
            var password = ConfigurationHelper.GetConfiguration(RouteDataController.FlightSpecification.User).RiskAssessment.Password;

            return !string.IsNullOrEmpty(userName) && !string.IsNullOrEmpty(password)
                && !RouteDataController.FlightSpecification.IsLocalFlight
                     && !RouteDataController.FlightSpecification.IsReclearenceFlight && !(RouteDataController is CPDPRouteDataController) && FlightSelectedRoute != null && FlightSelectedRoute.RouteWaypoints != null;

        }

        /// <summary>
        /// The route comes from the command parameter, so Ctrl+S and a row button can be enabled
        /// differently.
        /// </summary>
        private bool SaveRouteCommand_CanExecute(EFlightRoute route)
        {
            return IsViewmodelValid() && route != null && !RouteDataController.FlightSpecification.IsReclearenceFlight && !(RouteDataController is CPDPRouteDataController);
        }

        /// <summary>
        /// IsFastroutingInProgress raises no change notification, so the flag only takes effect
        /// when something else re-queries this command.
        /// </summary>
        private bool GenerateFastRoutingRoutes_CanExecute()
        {
            return !IsFastroutingInProgress && IsViewmodelValid() && !RouteDataController.FlightSpecification.IsReclearenceFlight && !(RouteDataController is CPDPRouteDataController);

        }

        /// <summary>
        /// Sends an OpenRiskAssessmentMessage through the MvvmLight default Messenger, with
        /// HandleRiskAssessmentCallback as its callback. The in-progress flag stays set until that
        /// callback runs, or is cleared at once if sending throws.
        /// </summary>
        public void LaunchRiskAssessmentWeb()
        {
            try
            {
                m_IsRiskAssessmentInProgress = true;
                var notif = new NotificationMessageAction<OpenRiskAssessmentMessage>(
                      this, "", HandleRiskAssessmentCallback);
                GalaSoft.MvvmLight.Messaging.Messenger.Default.Send(notif);
            }
            catch (Exception e)
            {
                m_IsRiskAssessmentInProgress = false;
                throw e;
            }
        }


        /// <summary>
        /// A cancelled dialog returns without refreshing, but the finally block still clears the
        /// in-progress flag. Any other result reloads the risk assessments.
        /// </summary>
        private void HandleRiskAssessmentCallback(OpenRiskAssessmentMessage message)
        {
            try
            {
                if (message.Result == MessageResult.Cancel)
                {
                    return;
                }

                this.RouteDataController.FlightDataController.UpdateRiskAssesments();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                m_IsRiskAssessmentInProgress = false;
            }
        }

        /// <summary>
        /// Depends on this view's SelectedRoute, not on the controller's FlightSelectedRoute.
        /// </summary>
        public bool EditSelectedRoute_CanExecute()
        {
            return SelectedRoute != null;
        }

        public void EditSelectedRoute()
        {
            EditRoute(SelectedRoute);
        }

        /// <summary>
        /// A null route starts a new route (CreateCustomRoute does this). IsEditRouteInProgress is
        /// re-announced because it reads the edit model's state.
        /// </summary>
        public void EditRoute(EFlightRoute route)
        {
            this.EditRouteViewModel.StartRouteEdit(route);
            RaisePropertyChanged(() => IsEditRouteInProgress);
        }

        /// <summary>
        /// Handles the end of an edit under a wait cursor. Changes are merged only when the edit
        /// reports a change, and the edit state is ended in every case.
        /// </summary>
        private void EditRouteViewModel_RouteEditEnded(object sender, EventArgs e)
        {
            using (new WindowWaitCursor())
            {
                if (this.EditRouteViewModel == null)
                {
                    return;
                }

                if (((RouteEditEndedEventArgs)e).HasRouteChanged)
                {
                    this.AddOrUpdateEditedRoute(this.EditRouteViewModel.RouteToEdit, this.EditRouteViewModel.OriginalRoute);
                    // On PDP planning flights, an edited route marks the PDP calculation as
                    // outdated and sets the parent's PDP error text.
                    if (this.RouteDataController.FlightDataController.FlightSpec.IsPDPPlanningFlight)
                    {
                        this.RouteDataController.FlightDataController.FlightSpec.NeedPDPPlanningReCalc = true;
                        this.NotifyPDPRouteHasChanged();
                    }
                }

                EndRouteEdit();
            }
        }

        /// <summary>
        /// A custom original is updated in place. Any other original, or none, leads to a new
        /// custom route built from the edited copy and handed to the controller, and the original
        /// is left untouched.
        /// </summary>
        private void AddOrUpdateEditedRoute(EFlightRoute editedroute, EFlightRoute originalRoute)
        {
            if (editedroute == null)
            {
                return;
            }

            if (originalRoute != null && originalRoute is ECustomFlightRoute)
            {
                SetFlighLevel(editedroute.FlightLevel, editedroute);

                // The old procedures are removed before the ATC items are rebuilt from the edited
                // text. SID, STAR (with their sources) and the approach are then copied back from
                // the edited copy.
                originalRoute.RemoveSid();
                originalRoute.RemoveStar();
                IESIDSTARCalculationSpecification sidStarCalculationSpecification = this.GetSidStarCalculationSpecification();
                this.RouteDataController.FlightRouteController.UpdateATCRouteItems(originalRoute, editedroute.ATCRoute, sidStarCalculationSpecification, false);
                originalRoute.SetSIDWithSource(editedroute.SID, editedroute.SidSource);
                originalRoute.SetSTARWithSource(editedroute.STAR, editedroute.StarSource);
                originalRoute.Approach = editedroute.Approach;
                // The original's runways are pushed into the flight specification, then this one
                // route is compared again.
                UpdateRunwaysFromFlightRoute(originalRoute);

                this.RouteDataController.CompareSingleRoute(originalRoute);
            }
            else
            {
                // The new custom route keeps the SID and STAR sources of the edited copy, so
                // user-chosen procedures stay marked as such.
                ECustomFlightRoute newRoute = this.RouteDataController.CreateCustomRoute(editedroute);
                newRoute.SidSource = editedroute.SidSource;
                newRoute.StarSource = editedroute.StarSource;

                RouteDataController.AddCustomRoute(newRoute);
            }
        }

        /// <summary>
        /// The in-progress flag is set only while StartFastRouting runs. It is cleared in finally
        /// even when the call throws.
        /// </summary>
        public void GenerateFastRoutingRoutes()
        {
            using (var waitCursor = new WindowWaitCursor())
            {
                try
                {
                    this.IsFastroutingInProgress = true;
                    RouteDataController.StartFastRouting();
                }
                catch (Exception e)
                {
                    throw e;
                }
                finally
                {
                    this.IsFastroutingInProgress = false;
                }
            }
        }

        /// <summary>
        /// A plain auto-property with no change notification.
        /// </summary>
        public bool IsFastroutingInProgress { get; set; }

        public void SaveRoute(EFlightRoute route)
        {
            RouteDataController.SaveRoute(route);
        }

        /// <summary>
        /// Starts from the reset values. The SID and STAR idents come from the route's procedures
        /// (empty if it has none), a variant is proposed only when the city pair already has a
        /// route, and the route type comes from the aircraft when one is configured.
        /// </summary>
        private void ShowSaveRouteWindow(EFlightRoute route)
        {
            ResetSaveRouteVariables();

            SaveRouteValue = route;
            SaveSIDIdent = route.SID?.Identifier ?? string.Empty;
            SaveSTARIdent = route.STAR?.Identifier ?? string.Empty;
            SaveRouteVariant = RouteDataController.DoesCityPairRouteExist(route) ?
                RouteDataController.GetNextRouteVariant(route) : "";

            if (IsViewmodelValid() && RouteDataController.FlightSpecification.Aircraft != null && !string.IsNullOrEmpty(RouteDataController.FlightSpecification.Aircraft.RouteType))
            {
                SaveRouteType = RouteDataController.FlightSpecification.Aircraft.RouteType;
            }


            // The window is opened before SaveRouteRequestReceived is raised, so listeners see the
            // fields already filled.
            SaveRouteWindowState = WindowState.Open;
            raiseSaveRouteRequestReceivedEvent();
        }

        private void raiseSaveRouteRequestReceivedEvent()
        {
            if (SaveRouteRequestReceived != null)
            {
                SaveRouteRequestReceived(this, null);
            }
        }

        private void RaiseSelectedRouteTypesChangedEvent()
        {
            if (SelectedRouteTypesChanged != null)
            {
                SelectedRouteTypesChanged(this, null);
            }
        }

        /// <summary>
        /// Each procedure ident is saved only when its checkbox is set; otherwise an empty string
        /// is stored. The window closes after the call returns.
        /// </summary>
        public void SaveRouteWithTypeAndVariant()
        {
            var sidIdent = "";
            if (SaveSIDIdentInRouteDatabase)
            {
                sidIdent = SaveSIDIdent;
            }
            var starIdent = "";

            if (SaveSTARIdentInRouteDatabase)
            {
                starIdent = SaveSTARIdent;
            }

            RouteDataController.SaveRouteWithTypeAndVariant(SaveRouteValue, SaveRouteType, SaveRouteVariant, SaveRouteRemarks, sidIdent, starIdent);
            SaveRouteWindowState = WindowState.Closed;
        }

        public void CancelSaveRoute()
        {
            SaveRouteWindowState = WindowState.Closed;
        }

        /// <summary>
        /// The two checkbox defaults come from the user's feature configuration on every reset; all
        /// text fields are emptied.
        /// </summary>
        private void ResetSaveRouteVariables()
        {
            SaveRouteValue = null;
            SaveSIDIdentInRouteDatabase = ConfigurationHelper.GetConfiguration(this.RouteDataController.User).Features.SaveSIDIdentInRouteDatabaseBool;
            SaveSIDIdent = "";

            SaveSTARIdentInRouteDatabase = ConfigurationHelper.GetConfiguration(this.RouteDataController.User).Features.SaveSTARIdentInRouteDatabaseBool;
            SaveSTARIdent = "";

            SaveRouteVariant = "";
            SaveRouteType = "";
            SaveRouteRemarks = "";
        }

        /// <summary>
        /// Always enabled, as is CanCancelSaveRoute below.
        /// </summary>
        private bool CanSaveRouteWithTypeAndVariant()
        {
            return true;
        }

        private bool CanCancelSaveRoute()
        {
            return true;
        }

        public void VisualizeRoute(EFlightRoute route)
        {
            RouteDataController.VisualizeRoute(route);
        }

        /// <summary>
        /// Disabled for a null route, a missing specification, or a reclearance flight.
        /// </summary>
        public bool VisualizeRoute_CanExecute(EFlightRoute route)
        {
            if (route == null)
            {
                return false;
            }

            if(RouteDataController.FlightDataController.FlightSpec == null || RouteDataController.FlightDataController.FlightSpec.IsReclearenceFlight)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Read from the application settings on each call. Only "true", in any letter case,
        /// disables validation; a missing key or any other text leaves it enabled.
        /// </summary>
        private bool IsAutoValidatinDisabled()
        {
            string disableValidation = ConfigurationManager.AppSettings["disableValidation"];
            if (!string.IsNullOrEmpty(disableValidation) && disableValidation.ToLower() == "true")
            {
                return true;
            }
            return false;
        }


        /// <summary>
        /// Wraps the route in a one-item list, so the single-route auto-selection rule in AddRoutes
        /// applies.
        /// </summary>
        public void AddRoute(EFlightRoute routeToAdd)
        {
            List<EFlightRoute> routeList = new List<EFlightRoute>() { routeToAdd };
            AddRoutes(routeList);
        }

        /// <summary>
        /// Validates, numbers and merges incoming routes into a new list, re-applies a
        /// company-route selection, and publishes the list once at the end.
        /// </summary>
        public void AddRoutes(IEnumerable<EFlightRoute> routes)
        {
            // routes is enumerated several times below (Any, First, foreach, Count), so a lazily
            // evaluated sequence is evaluated again on each pass.
            if (!routes.Any())
                return;

            // The whole batch is judged by its first route. If that route's source type lies
            // within SavedRoute and the controller's flags do not include that type, every route
            // in the batch is dropped.
            if (routes.First().RouteSource != null && RouteTypeFlags.SavedRoute.HasFlag(routes.First().RouteSource.RouteType) && !RouteDataController.RouteTypeFlags.HasFlag(routes.First().RouteSource.RouteType))
            {
                return;
            }

            var newAvailableRoutes = AvailableRoutes;
            bool isAutoValidationDisabled = IsAutoValidatinDisabled();

            // PDP routes never trigger automatic validation here.
            if (RouteDataController is CPDPRouteDataController)
            {
                isAutoValidationDisabled = true;
            }

            EFlightSpecification currentFlightSpecification = RouteDataController.FlightSpecification as EFlightSpecification;

            bool shouldUseMissedApproachForAlternateRoutes = ConfigurationHelper.GetConfiguration(RouteDataController.User).Features.ShouldUseMissedApproachForAlternateRoutesBool;

            List<EFlightRoute> listOfNewlyAddedRoutes = new List<EFlightRoute>();
            foreach (EFlightRoute inputRoute in routes)
            {
                if (inputRoute != null)
                {
                    // The number is assigned before the route is accepted, so rejected routes also
                    // use up numbers.
                    inputRoute.RouteNumber = m_RouteCount++;

                    inputRoute.SpecificRuteType = this.GetSpecificRoutetype();

                    // Missed approaches are applied before the ATC route is resolved, so
                    // IsRouteValid sees the updated route.
                    currentFlightSpecification.UpdateRouteWithMissedApproach(inputRoute, shouldUseMissedApproachForAlternateRoutes);

                    // A route is accepted if its ATC route resolves, or without that check if it
                    // is a company, custom or fast-routing route. Any other route is dropped
                    // silently.
                    if (IsRouteValid(inputRoute) || (inputRoute is ECompanyFlightRoute || inputRoute is ECustomFlightRoute || inputRoute.RouteSource == ERouteSource.FastroutingRouteSource))
                    {
                        // not an Company route selected then apply
                        if ((!(inputRoute is ECompanyFlightRoute) || !newAvailableRoutes.Any(r => (r is ECompanyFlightRoute && !string.IsNullOrEmpty(r.FMSId)) && !string.IsNullOrEmpty(inputRoute.FMSId) && (r.FMSId == inputRoute.FMSId.Trim()))))
                        {
                            // Added unless it is a company route whose trimmed FMSId equals the
                            // FMSId of a company route already listed. Validation below still runs
                            // for such a duplicate.
                            RouteDataController.User.UpdateAdditionalProcedureDistance(inputRoute);
                            listOfNewlyAddedRoutes.Add(inputRoute);
                        }

                        if (!isAutoValidationDisabled)
                        {
                            // Custom routes are validated only when they are not direct routes and
                            // have a non-blank ATC route.
                            if (!(inputRoute is ECustomFlightRoute) || (!inputRoute.IsDirectRoute && !string.IsNullOrWhiteSpace(inputRoute.ATCRoute)))
                            {
                                RouteDataController.ValidateRouteAsync(inputRoute);
                            }
                        }
                    }
                }
            }

            // Select is lazy, so the flight rules and the CalculatedATCRouteChanged handler are
            // applied only when AddRange enumerates it. The duplicate filter still sees the list
            // from before this call, because newAvailableRoutes is reassigned only after AddRange
            // returns.
            var newPDPRoutesfromFML = listOfNewlyAddedRoutes.Where(r => IsAlreadyAvailableCompanyRoute(r, newAvailableRoutes) == false).Select(r =>
            {
                r.FlightRules = GetFlightRules();
                r.CalculatedATCRouteChanged += this.route_CalculatedATCRouteChanged;
                return r;
            });

            newAvailableRoutes = newAvailableRoutes.AddRange(newPDPRoutesfromFML);

            // Only company routes from this batch can take over an existing selection.
            var newCompanyRoutesfromFML = listOfNewlyAddedRoutes.Select(r => r as ECompanyFlightRoute).Where(r => r != null).ToList();
            if (FlightSelectedRoute != null && newCompanyRoutesfromFML.Any())
            {
                // Applying existing selection to new routes

                ECompanyFlightRoute selectedRouteAsCompanyRoute = null;
                ECompanyFlightRoute selectedOriginalRouteAsCompanyRoute = null;
                ECompanyFlightRoute companyRouteMatchingSelection = null;

                selectedRouteAsCompanyRoute = FlightSelectedRoute as ECompanyFlightRoute;
                if (selectedRouteAsCompanyRoute != null)
                {
                    // The company-route match is checked first, and a custom route whose original
                    // is a company route is checked second. Since the selection cannot be both, at
                    // most one lookup finds a match.
                    companyRouteMatchingSelection = newCompanyRoutesfromFML.FirstOrDefault(r => !string.IsNullOrEmpty(r.FMSId) && selectedRouteAsCompanyRoute.FMSId == r.FMSId);
                }

                var selectedRouteAsCustomRoute = FlightSelectedRoute as ECustomFlightRoute;
                selectedOriginalRouteAsCompanyRoute = selectedRouteAsCustomRoute?.OriginalRoute as ECompanyFlightRoute;
                if (selectedOriginalRouteAsCompanyRoute != null)
                {
                    companyRouteMatchingSelection = newCompanyRoutesfromFML.FirstOrDefault(r => !string.IsNullOrEmpty(r.FMSId) && selectedOriginalRouteAsCompanyRoute.FMSId == r.FMSId);
                }

                if (companyRouteMatchingSelection != null)
                {

                    // Apply to Company Route
                    var mergingRoute = newAvailableRoutes.Where(r => r is ECompanyFlightRoute && !string.IsNullOrEmpty(r.FMSId) && r.FMSId == companyRouteMatchingSelection.FMSId).FirstOrDefault();
                    // The listed company route with the same FMSId inherits the current SID, STAR
                    // (with sources) and flight level, and becomes the selection.
                    if (mergingRoute != null)
                    {
                        this.RouteDataController.FlightRouteController.UpdateATCRouteItemsWithDepartureProcedure(mergingRoute, FlightSelectedRoute.SID, FlightSelectedRoute.SidSource);
                        this.RouteDataController.FlightRouteController.UpdateATCRouteItemsWithArrivalProcedure(mergingRoute, FlightSelectedRoute.STAR, FlightSelectedRoute.StarSource);

                        mergingRoute.FlightLevel = FlightSelectedRoute.FlightLevel;

                        SelectRoute(mergingRoute);
                        IsSelected = FlightSelectedRoute != null;

                        SaveRouteCommand.RaiseCanExecuteChanged();
                    }

                    // Remove Placeholder
                    foreach (var placeHolderRoute in newAvailableRoutes.Where(r => r is ECustomFlightRoute && !string.IsNullOrEmpty(r.FMSId) && r.FMSId == companyRouteMatchingSelection.FMSId).ToList())
                    {
                        // Custom placeholder routes with that FMSId are taken out of the list and
                        // detached from the ATC-change handler.
                        placeHolderRoute.CalculatedATCRouteChanged -= this.route_CalculatedATCRouteChanged;
                        newAvailableRoutes = newAvailableRoutes.Remove(placeHolderRoute);
                    }
                }
            }

            // A single custom or fast-routing route is selected right away. The second SelectRoute
            // repeats the selection with whatever the controller now reports, and the controller's
            // level is then aligned to that route's level.
            if (routes.Count() == 1)
            {
                EFlightRoute route = routes.First();
                if (route != null && (route is ECustomFlightRoute || (route.RouteSource != null && route.RouteSource.Equals(FastroutingGenerator.RouteSource))))
                {
                    this.SelectRoute(route);
                    this.SelectRoute(FlightSelectedRoute);
                    if (FlightSelectedRoute != null && RouteDataController.Flightlevel != FlightSelectedRoute.FlightLevel)
                    {
                        RouteDataController.SetFlightlevel(FlightSelectedRoute.FlightLevel);
                    }
                }
            }

            // Procedures, commands and busy state are refreshed before the new list is published
            // by the last call.
            RefreshSIDSTARs();

            FetchRoutesCommand.RaiseCanExecuteChanged();
            RaisePropertyChanged(() => IsRouteDownloadInProgress);
            RaisePropertyChanged(() => ShowBusy);

            UpdateAvailableRoutes(newAvailableRoutes);
        }

        /// <summary>
        /// Only company routes can count as already listed. A match needs equal, non-empty FMSIds
        /// on the listed route; unlike the trimmed check in AddRoutes, FMSIds are not trimmed here.
        /// </summary>
        private static bool IsAlreadyAvailableCompanyRoute(EFlightRoute route, ImmutableList<EFlightRoute> availableRoutes)
        {
            return route is ECompanyFlightRoute && availableRoutes.Any(r => r is ECompanyFlightRoute && !string.IsNullOrEmpty(r.FMSId) && r.FMSId == route.FMSId);
        }

        /// <summary>
        /// Without a controller the rules default to instrument flight rules; otherwise the
        /// controller decides.
        /// </summary>
        public IEFlightRules GetFlightRules()
        {
            if (RouteDataController == null)
            {
                return new EInstrumentalFlightRules();
            }
            return RouteDataController.GetFlightRules();
        }

        /// <summary>
        /// A route that already carries a resolved ATC route counts as valid without resolving it
        /// again.
        /// </summary>
        private bool IsRouteValid(EFlightRoute route)
        {
            if (route.ResolvedAtcRoute != null)
            {
                return true;
            }
            return ResolveAtcRoute(route);
        }

        /// <summary>
        /// Resolves the ATC route without SID/STAR between the two airport identifiers at the
        /// route's flight level, using SID and STAR identifiers. It derives the FIR list for the
        /// departure time and stores both on the route.
        /// </summary>
        private bool ResolveAtcRoute(EFlightRoute route)
        {
            ATCRouteResolverManager atcResolver = new ATCRouteResolverManager(this.NavLookUpService);
            string atcRouteToResolve = string.Empty;

            try
            {
                atcRouteToResolve = route.ATCRouteWithoutSIDSTAR;
                var sidStarInfo = new SidStarInfo() { SidStrategy = SidStarStrategyType.USE_SID_IDS, StarStrategy = SidStarStrategyType.USE_STAR_IDS };
                IATCRouteResolverResult resolveResult = atcResolver.ResolveAtcRoute(route.DepartureAirport.Airport.Identifier, route.DestinationAirport.Airport.Identifier, atcRouteToResolve, route.FlightLevel, sidStarInfo);
                var airspaces = atcResolver.GetFirListFromResolvedRoute(this.RouteDataController.DepartureTime, resolveResult);
                route.SetResolvedAtcRoute(resolveResult.ResolvedRoute, airspaces);
                return (route.ResolvedAtcRoute != null);
            }
            catch (Exception ex)
            {
                // Any failure, including missing airports, is logged at debug level to the
                // RouteViewModel logger and reported as false.
                ASLogManager.Instance.GetLogger(typeof(RouteViewModel)).Debug($@"ATC route {atcRouteToResolve} could not be resolved.", ex);
            }

            return false;
        }

        IPPS8NavLookupService m_NavLookupService;
        /// <summary>
        /// Recreated when it is missing or no longer valid for the controller's current departure
        /// time, because that time can change after construction.
        /// </summary>
        public IPPS8NavLookupService NavLookUpService
        {
            get
            {
                if (m_NavLookupService == null || m_NavLookupService.IsValid(RouteDataController.DepartureTime) == false)
                {
                    m_NavLookupService = NavLookupService.Instance(RouteDataController.DepartureTime, RouteDataController.FlightDataController.User);
                }

                return m_NavLookupService;
            }
        }
        /// <summary>
        /// Gets the Route Type based on the Airports passed into the function and the flight Specification
        /// </summary>
        /// <param name="route">The flight</param>
        /// <returns></returns>
        public SpecificRouteType GetSpecificRoutetype(EFlightRoute route)
        {
            // Works from the airports alone, unlike the parameterless overload. A missing route,
            // airport, parent or specification throws, and so does an airport pair that matches no
            // case.
            if (route?.DepartureAirport?.Airport == null || route.DestinationAirport?.Airport == null)
            {
                throw new Exception("Missing route or departure or destination airport");
            }

            IAirport depAirport = route.DepartureAirport.Airport;
            IAirport destAirport = route.DestinationAirport.Airport;

            if (Parent == null || Parent.FlightDataController == null)
            {
                throw new Exception("Missing RouteViewModel or FlightDataController");
            }

            EFlightSpecification FlightSpecification = Parent.FlightDataController.FlightSpec;

            if (FlightSpecification == null)
            {
                throw new Exception("Missing FlightSpecification");
            }


            // PDP routes are recognised only on PDP planning flights; otherwise they fall through
            // to the airport checks.
            if (route is EPDPRoute && FlightSpecification.IsPDPPlanningFlight)
            {
                return SpecificRouteType.PDPRoute;
            }

            // Example: a flight from A to B with ALT1 C and ALT2 D. A→B gives Destination
            // (RCFRoute on a reclearance flight), B→C gives Alternate1, and B→D gives Alternate2.
            if (FlightSpecification.DepartureAirport?.Identifier == depAirport.Identifier)
            {
                if (FlightSpecification.DestinationAirport?.Identifier == destAirport.Identifier)
                {
                    if (FlightSpecification.IsReclearenceFlight)
                    {
                        return SpecificRouteType.RCFRoute;
                    }
                    else
                    { 
                        return SpecificRouteType.Destination;
                    }
                }
            }
            if (FlightSpecification.DestinationAirport?.Identifier == depAirport.Identifier)
            {
                if (FlightSpecification.ALT1?.Identifier == destAirport.Identifier)
                {
                    return SpecificRouteType.Alternate1;
                }
            }
            if (FlightSpecification.DestinationAirport?.Identifier == depAirport.Identifier)
            {
                if (FlightSpecification.ALT2?.Identifier == destAirport.Identifier)
                {
                    return SpecificRouteType.Alternate2;
                }
            }
            // C→D, from ALT1 to ALT2, also gives Alternate2.
            if (FlightSpecification.ALT1?.Identifier == depAirport.Identifier)
            {
                if (FlightSpecification.ALT2?.Identifier == destAirport.Identifier)
                {
                    return SpecificRouteType.Alternate2;
                }
            }
            // A route from the RCF airport to ALT2 is Alternate2 as well.
            if (FlightSpecification.RCFAirport?.Identifier == depAirport.Identifier)
            {
                if (FlightSpecification.ALT2?.Identifier == destAirport.Identifier)
                {
                    return SpecificRouteType.Alternate2;
                }
            }
            // Checked last, so a departure-to-DALT route is Takeoff only if no earlier pair
            // matched. When DALT equals the destination, such a route is classed as Destination.
            if (FlightSpecification.DepartureAirport?.Identifier == depAirport.Identifier)
            {
                if (FlightSpecification.DALT?.Identifier == destAirport.Identifier)
                {
                    return SpecificRouteType.Takeoff;
                }
            }

            //if no other airports, set it to other
            throw new Exception("Specific route type could not be determined");
        }

        /// <summary>
        /// Gets the Route Type based on the Airports passed into the function and the flight Specification
        /// </summary>
        /// <returns></returns>
        public SpecificRouteType GetSpecificRoutetype()
        {
            // Checked in this order, and the first matching is wins, so a controller type derived
            // from an earlier type in the list gets the earlier result. Unknown types throw.
            if (RouteDataController is CDestinationRouteDataController)
            {
                return SpecificRouteType.Destination;
            }
            if (RouteDataController is CAlternate1RouteDataController)
            {
                return SpecificRouteType.Alternate1;
            }
            if (RouteDataController is CAlternate2RouteDataController)
            {
                return SpecificRouteType.Alternate2;
            }
            if (RouteDataController is CTakeOffAlternateRouteDataController)
            {
                return SpecificRouteType.Takeoff;
            }
            if (RouteDataController is CRIFDestinationRouteDataController)
            {
                return SpecificRouteType.RCFRoute;
            }
            if (RouteDataController is CPDPRouteDataController)
            {
                return SpecificRouteType.PDPRoute;
            }

            throw new Exception("Route Data Controller Type is not known");
        }

        /// <summary>
        /// Re-validates a route whose ATC route changed, using the same skip rules as AddRoutes: no
        /// validation when disabled by setting, or for direct or blank custom routes.
        /// </summary>
        private void route_CalculatedATCRouteChanged(object sender, EventArgs e)
        {
            EFlightRoute route = sender as EFlightRoute;

            if (route == null)
                return;

            if (!IsAutoValidatinDisabled())
            {
                if (!(route is ECustomFlightRoute) || (!route.IsDirectRoute && !string.IsNullOrWhiteSpace(route.ATCRoute)))
                {
                    //ATCRoute or other value has changed. validate again
                    RouteDataController.ValidateRouteAsync(route);
                }
            }
        }

        /// <summary>
        /// The lists are refreshed first and the selected SID, STAR and approach are then
        /// re-applied in that order, so each selection is looked up in a fresh list.
        /// </summary>
        private void RefreshSIDSTARs()
        {
            this.SelectProcedureViewModel.RefreshAll();
            this.SelectProcedureViewModel.SetSelectedSid();
            this.SelectProcedureViewModel.SetSelectedStar();
            this.SelectProcedureViewModel.SetSelectedApproach();

        }

        /// <summary>
        /// Shows the Select SID or STAR Airport Procedure window
        /// </summary>
        public void ShowSelectSIDSTARWindow(EFlightRoute route)
        {
            // The procedure model is pointed at the route before the window opens.
            InitializeSelectProcedureViewModel(route);

            this.SelectAirportProcedureWindowState = WindowState.Open;
        }

        public void ShowRouteValidationWindow()
        {
            this.RouteValidationViewModel.IsATCFlightplanTextboxFocused = true;
            this.RouteValidationWindowState = WindowState.Open;
        }

        /// <summary>
        /// Setting Route before RefreshSIDSTARs makes the lists belong to this route.
        /// </summary>
        private void InitializeSelectProcedureViewModel(EFlightRoute route)
        {
            this.SelectProcedureViewModel.Route = route;
            RefreshSIDSTARs();

            // A negative index means no tab has been chosen yet; a tab chosen earlier is kept.
            if (this.SelectProcedureViewModel.SelectedProcedureTabIndex < 0)
            {
                this.SelectProcedureViewModel.SelectedProcedureTabIndex = RouteDataController.GetDefaultProcedureTabIndex();
            }
        }

        /// <summary>
        /// Can execute logic for ShowSelectSIDSTARWindow
        /// </summary>
        /// <returns></returns>
        private bool CanShowSelectSIDSTARWindow(EFlightRoute route)
        {
            // Disabled for null routes, direct routes, and while an edit is in progress.
            if (route == null)
                return false;

            if (route.IsDirectRoute)
                return false;

            if (IsEditRouteInProgress)
                return false;

            return true;
        }

        private IEnumerable<ASMapLine> m_SIDPoints;
        private IEnumerable<ASMapLine> m_STARPoints;

        /// <summary>
        /// Raises a change on every assignment, even for the same list.
        /// </summary>
        public IEnumerable<ASMapLine> SIDPoints
        {
            get
            {
                return m_SIDPoints;
            }
            set
            {
                m_SIDPoints = value;
                RaisePropertyChanged(() => SIDPoints);
            }
        }

        /// <summary>
        /// Unlike SIDPoints, a change is raised only when the reference actually changes.
        /// </summary>
        public IEnumerable<ASMapLine> STARPoints
        {
            get
            {
                return m_STARPoints;
            }
            set
            {
                if (this.STARPoints != value)
                {
                    m_STARPoints = value;
                    RaisePropertyChanged(() => STARPoints);
                }
            }
        }

        /// <summary>
        /// The toggle lives on the route itself; this view model keeps no state for it.
        /// </summary>
        public void ToggleShowATCRouteType(EFlightRoute route)
        {
            route.ToggleShowATCRouteType();
        }

        public EFlightRoute SaveRouteValue { get; set; }


        /// <summary>
        /// Filled from configuration in ResetSaveRouteVariables and read by
        /// SaveRouteWithTypeAndVariant to decide whether the SID ident is stored.
        /// </summary>
        public bool SaveSIDIdentInRouteDatabase
        {
            get
            {
                return m_SaveSIDIdentInRouteDatabase;
            }
            set
            {
                m_SaveSIDIdentInRouteDatabase = value;
                RaisePropertyChanged(() => SaveSIDIdentInRouteDatabase);
            }
        }

        private bool m_SaveSIDIdentInRouteDatabase;

        public string SaveSIDIdent
        {
            get
            {
                return m_SaveSIDIdent;
            }
            set
            {
                m_SaveSIDIdent = value;
                RaisePropertyChanged(() => SaveSIDIdent);
            }
        }

        private string m_SaveSIDIdent;

        public bool SaveSTARIdentInRouteDatabase
        {
            get
            {
                return m_SaveSTARIdentInRouteDatabase;
            }
            set
            {
                m_SaveSTARIdentInRouteDatabase = value;
                RaisePropertyChanged(() => SaveSTARIdentInRouteDatabase);
            }
        }

        private bool m_SaveSTARIdentInRouteDatabase;

        public string SaveSTARIdent
        {
            get
            {
                return m_SaveSTARIdent;
            }
            set
            {
                m_SaveSTARIdent = value;
                RaisePropertyChanged(() => SaveSTARIdent);
            }
        }

        private string m_SaveSTARIdent;

        public string SaveRouteVariant
        {
            get
            {
                return m_SaveRouteVariant;
            }
            set
            {
                m_SaveRouteVariant = value;
                RaisePropertyChanged(() => SaveRouteVariant);
            }
        }

        private string m_SaveRouteVariant;

        public string SaveRouteType
        {
            get
            {
                return m_SaveRouteType;
            }
            set
            {
                m_SaveRouteType = value;
                RaisePropertyChanged(() => SaveRouteType);
            }
        }

        private string m_SaveRouteType;

        public string SaveRouteRemarks
        {
            get
            {
                return m_SaveRouteRemarks;
            }
            set
            {
                m_SaveRouteRemarks = value;
                RaisePropertyChanged(() => SaveRouteRemarks);
            }
        }

        private string m_SaveRouteRemarks;

        /// <summary>
        /// These three properties have no field of their own; they read and write the controller's
        /// via-point settings directly.
        /// </summary>
        public string AutoRouteViaPoints
        {
            get
            {
                return RouteDataController.ViaPoints;
            }
            set
            {
                RouteDataController.ViaPoints = value;
                RaisePropertyChanged(() => AutoRouteViaPoints);
            }
        }

        public string AutoRouteNotViaPoints
        {
            get
            {
                return RouteDataController.NotViaPoints;
            }
            set
            {
                RouteDataController.NotViaPoints = value;
                RaisePropertyChanged(() => AutoRouteNotViaPoints);
            }
        }

        public string AutoRouteNotViaFIR
        {
            get
            {
                return RouteDataController.NotViaFIRs;
            }
            set
            {
                RouteDataController.NotViaFIRs = value;
                RaisePropertyChanged(() => AutoRouteNotViaFIR);
            }
        }

        /// <summary>
        /// Gets the minimum required runway length as configured in the Aircraft settings.
        /// </summary>
        /// <returns></returns>
        private ASLength GetMinRwyLength()
        {
            // Returns zero feet when there is no controller, specification, aircraft or aircraft
            // type.
            var minRwyLength = ASLength.Create<Feet>(0.0);
            if (this.RouteDataController == null || this.RouteDataController.FlightSpecification == null)
            {
                return minRwyLength;
            }

            var aircraft = this.RouteDataController.FlightSpecification.Aircraft;
            if (aircraft != null && aircraft.Type != null)
            {
                minRwyLength = aircraft.Type.MinRunwayLength;
            }
            return minRwyLength;
        }

        public IESIDSTARCalculationSpecification GetSidStarCalculationSpecification()
        {
            // Uses the controller's current runways; either identifier may be null.
            string departureRunwayIdentifier = this.RouteDataController?.DepartureRunway?.Identifier;
            string destinationRunwayIdentifier = this.RouteDataController?.DestinationRunway?.Identifier;

            return this.GetSidStarCalculationSpecification(departureRunwayIdentifier, destinationRunwayIdentifier);
        }

        public IESIDSTARCalculationSpecification GetSidStarCalculationSpecification(string departureRunwayIdentifier, string destinationRunwayIdentifier)
        {
            // Without a controller or specification, the library default specification is
            // returned.
            if (this.RouteDataController == null || this.RouteDataController.FlightSpecification == null)
            {
                return ASRoute.ExtentionMethods.SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            }

            var sidStarCalculationOptions = this.RouteDataController.FlightSpecification.GetSidStarCalculationSpecification(departureRunwayIdentifier, destinationRunwayIdentifier);
            FeaturesSettings featuresSettings = ConfigurationHelper.GetConfiguration(this.RouteDataController.FlightSpecification.User).Features;

            // Two user feature settings override the specification's values for approach enroute
            // transitions and approach-to-STAR connection.
            sidStarCalculationOptions.ShouldAddApproachEnrouteTransitionsToSTARList = featuresSettings.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
            sidStarCalculationOptions.ShouldAlwaysConnectApproachesToStars = featuresSettings.ShouldAlwaysConnectApproachesToStarsBool;
            return sidStarCalculationOptions;
        }

        /// <summary>
        /// Opened by ShowSelectSIDSTARWindow, and closed by EndProcedureSelection (in finally) or
        /// CancelProcedureSelection.
        /// </summary>
        public WindowState SelectAirportProcedureWindowState
        {
            get { return m_SelectAirportProcedureWindowState; }
            set
            {
                m_SelectAirportProcedureWindowState = value;
                RaisePropertyChanged(() => SelectAirportProcedureWindowState);
            }
        }

        private WindowState m_SelectAirportProcedureWindowState;

        /// <summary>
        /// Opened by ShowRouteValidationWindow.
        /// </summary>
        public WindowState RouteValidationWindowState
        {
            get { return m_RouteValidationWindowState; }
            set
            {
                m_RouteValidationWindowState = value;
                RaisePropertyChanged(() => RouteValidationWindowState);
            }
        }

        private WindowState m_RouteValidationWindowState;


        /// <summary>
        /// Property which indicates whether the 'save route' window is currently open
        /// </summary>
        public WindowState SaveRouteWindowState
        {
            get { return this.m_SaveRouteWindowState; }
            set
            {
                this.m_SaveRouteWindowState = value;
                RaisePropertyChanged(() => SaveRouteWindowState);
            }
        }

        private WindowState m_SaveRouteWindowState;

        /// <summary>
        /// The only place that replaces m_AvailableRoutes. ShowBusy is re-announced because it
        /// depends on the list being empty.
        /// </summary>
        private void UpdateAvailableRoutes(ImmutableList<EFlightRoute> routes)
        {
            m_AvailableRoutes = routes;
            RaisePropertyChanged(() => AvailableRoutes);
            RaisePropertyChanged(() => ShowBusy);
        }

        /// <summary>
        /// Read-only; callers change the list through the add, remove and clear methods.
        /// </summary>
        public ImmutableList<EFlightRoute> AvailableRoutes
        {
            get
            {
                return m_AvailableRoutes;
            }
        }

        /// <summary>The city pair's default company route (the one with no type and no variant), or null.</summary>
        public EFlightRoute DefaultRoute => AvailableRoutes.OfType<ECompanyFlightRoute>().FirstOrDefault(r => string.IsNullOrEmpty(r.RouteType) && string.IsNullOrEmpty(r.RouteVariant));

        /// <summary>
        /// Passes the selection, including null, to the parent with this leg's view model.
        /// </summary>
        public void OnSelectRoute(EFlightRoute selectedRoute)
        {
            Parent.OnSelectRoute(selectedRoute, this);
        }

        /// <summary>
        /// Every assignment clears the draft route on the map and redraws it, even for the same
        /// route. Null only clears it.
        /// </summary>
        public EFlightRoute SelectedRoute
        {
            get { return (m_selectedRoute); }
            set
            {
                m_selectedRoute = value;
                ClearDraftRoute();
                DrawDraftRoute(m_selectedRoute);
                RaisePropertyChanged(() => this.SelectedRoute);
            }
        }

        /// <summary>
        /// The controller's selection. It can differ from SelectedRoute, which is this view's own
        /// highlighted route.
        /// </summary>
        public EFlightRoute FlightSelectedRoute
        {
            get
            {
                return RouteDataController?.SelectedRoute;
            }
        }

        /// <summary>
        /// Ends the edit of the selected Route
        /// </summary>
        private void EndRouteEdit()
        {
            // Works even when no edit was running; the IsEditRouteInProgress change is raised
            // either way.
            if (EditRouteViewModel != null)
            {
                EditRouteViewModel.IsEditRouteInProgress = false;
            }
            RaisePropertyChanged(() => IsEditRouteInProgress);
        }


        private EFlightRoute m_selectedRoute = null;

        /// <summary>
        /// Runways are taken from the route first, so the SID/STAR refresh that follows works
        /// against the new runways.
        /// </summary>
        private void AfterRouteSelected()
        {
            UpdateRunwaysFromFlightRoute(this.FlightSelectedRoute);
            this.RefreshSIDSTARs();
            this.UpdateFlightRulesForFlight(FlightSelectedRoute);

            // Missed approaches are re-checked only for the destination and alternate legs.
            if (this.RouteDataController is CDestinationRouteDataController || this.RouteDataController is CAlternate1RouteDataController || this.RouteDataController is CAlternate2RouteDataController)
            {
                UpdateAlternateRouteMissedApproach(this.RouteDataController, this.FlightSelectedRoute);
            }

            RaiseAllSidStarPropertyChanged();

            if (this.SaveRouteCommand != null)
                this.SaveRouteCommand.RaiseCanExecuteChanged();

            if (this.SelectSIDSTARCommand != null)
                this.SelectSIDSTARCommand.RaiseCanExecuteChanged();

            // Marking runs last, after procedures and commands have been updated.
            MarkRouteAsSelected(this.FlightSelectedRoute);

            RaisePropertyChanged(() => FlightSelectedRoute);
            RaisePropertyChanged(() => IsSelected);
        }

        /// <summary>
        /// Clears the flag on every listed route, then sets it on the given one, even if that route
        /// is not in the list.
        /// </summary>
        private void MarkRouteAsSelected(EFlightRoute flightSelectedRoute)
        {
            foreach (var route in this.AvailableRoutes)
            {
                route.IsFlightSelectedRoute = false;
            }

            flightSelectedRoute.IsFlightSelectedRoute = true;
        }

        /// <summary>
        /// The destination leg pushes its approach into the ALT1 and ALT2 routes, while an
        /// alternate leg updates its own selected route from the route before it.
        /// </summary>
        public void UpdateAlternateRouteMissedApproach(CRouteDataController routeDataController, EFlightRoute selectedRoute)
        {
            if (routeDataController == null || routeDataController.FlightSpecification == null || selectedRoute == null)
            {
                return;
            }

            EFlightSpecification flightSpecification = routeDataController.FlightSpecification as EFlightSpecification;

            if (flightSpecification == null)
            {
                return;
            }

            EFlightRoute destinationRoute = flightSpecification.FlightRoute;

            if (routeDataController is CDestinationRouteDataController)
            {
                this.UpdateAlternateRouteMissedApproach(routeDataController, destinationRoute, flightSpecification.ALT1Route);

                // With NONJAR calculation and an ALT1, ALT2 follows ALT1's approach instead of the
                // destination's.
                if (flightSpecification.UseNONJARCalculation && flightSpecification.ALT1 != null)
                {
                    destinationRoute = flightSpecification.ALT1Route;
                }

                this.UpdateAlternateRouteMissedApproach(routeDataController, destinationRoute, flightSpecification.ALT2Route);
            }

            if (routeDataController is CAlternate1RouteDataController || routeDataController is CAlternate2RouteDataController)
            {
                bool shouldUseMissedApproachForAlternateRoutes = ConfigurationHelper.GetConfiguration(Parent.FlightDataController.User).Features.ShouldUseMissedApproachForAlternateRoutesBool;
                // On the ALT1 leg, with NONJAR calculation and the configuration flag, ALT2 is
                // also updated from ALT1.
                if ((routeDataController is CAlternate1RouteDataController && flightSpecification.UseNONJARCalculation) && shouldUseMissedApproachForAlternateRoutes)
                {
                    this.UpdateAlternateRouteMissedApproach(routeDataController, flightSpecification.ALT1Route, flightSpecification.ALT2Route);
                }

                // Example: on the ALT2 leg with NONJAR calculation and ALT1 set, the ALT2 route's
                // missed approach comes from ALT1's approach rather than the destination's.
                if (routeDataController is CAlternate2RouteDataController && flightSpecification.UseNONJARCalculation && flightSpecification.ALT1 != null)
                {
                    destinationRoute = flightSpecification.ALT1Route;
                }

                if (destinationRoute == null || destinationRoute.Approach == null)
                {
                    return;
                }

                this.UpdateAlternateRouteMissedApproach(routeDataController, destinationRoute, selectedRoute);
            }
        }

        /// <summary>
        /// Does nothing unless both routes exist, the destination has an approach, the
        /// configuration allows it, and ShouldUpdateAlternateRouteMissedApproach agrees.
        /// </summary>
        private void UpdateAlternateRouteMissedApproach(CRouteDataController routeDataController, EFlightRoute destinationRoute, EFlightRoute alternateRoute)
        {
            if (routeDataController == null || routeDataController.FlightSpecification == null)
            {
                return;
            }

            if (destinationRoute == null || destinationRoute.Approach == null || alternateRoute == null)
            {
                return;
            }

            bool shouldUseMissedApproachForAlternateRoutes = ConfigurationHelper.GetConfiguration(this.RouteDataController.User).Features.ShouldUseMissedApproachForAlternateRoutesBool;
            if (!shouldUseMissedApproachForAlternateRoutes)
            {
                return;
            }

            if (!ShouldUpdateAlternateRouteMissedApproach(destinationRoute, alternateRoute))
            {
                return;
            }

            string approachIdentifier = destinationRoute.Approach.Identifier;
            // The alternate is tagged by its airports before the specification looks up the
            // matching missed approach.
            alternateRoute.SpecificRuteType = this.GetSpecificRoutetype(alternateRoute);

            // If no missed approach matches, the alternate keeps its current SID. If one does, it
            // replaces the SID under the old source, then the ATC items are rebuilt and resolved
            // again.
            MissedApproachWrapper myMissedApproach = routeDataController.FlightSpecification.GetSpecificMissedApproach(alternateRoute, approachIdentifier);
            if (myMissedApproach != null)
            {
                alternateRoute.RemoveSid();
                alternateRoute.SetSID(myMissedApproach, alternateRoute.SidSource);
                this.RouteDataController.FlightRouteController.UpdateATCRouteItemsWithDepartureProcedure(alternateRoute, alternateRoute.SID, alternateRoute.SidSource);
                this.ResolveAtcRoute(alternateRoute);
                RaiseAllSidStarPropertyChanged();
            }
        }

        /// <summary>
        /// Decides whether an alternate's SID may be replaced by a missed approach.
        /// </summary>
        private bool ShouldUpdateAlternateRouteMissedApproach(EFlightRoute destinationRoute, EFlightRoute alternateRoute)
        {
            if (alternateRoute == null)
            {
                return false;
            }
            // Example: the alternate's SID is the missed approach for approach X while the
            // destination now uses Y, which gives true even if the user chose it. Any other
            // user-chosen SID gives false; no SID or a system-chosen one gives true.
            if (destinationRoute != null && destinationRoute.Approach != null && alternateRoute.SID is MissedApproachWrapper && alternateRoute.SID.Identifier != destinationRoute.Approach.Identifier)
            {
                return true;
            }
            if (alternateRoute.SID != null && alternateRoute.SidSource.ProcedureType == ProcedureSourceType.USER)
            {
                //no NONJARCalc, user has selected a missed approach, don't change this
                return false;
            }
            return true;
        }

        /// <summary>
        /// Only the destination leg changes the flight's rules.
        /// </summary>
        public void UpdateFlightRulesForFlight(EFlightRoute route)
        {
            if (route == null || !(this.RouteDataController is CDestinationRouteDataController))
                return;

            if (route.IsEndOfRouteVFR)
            {
                this.RouteDataController.FlightSpecification.FlightRules = new IFRThenVFRFlightRule();
            }

            // Checked last, so a route flagged as VFR at both ends ends up with
            // VFRThenIFRFlightRule. A route with neither flag leaves the current rules unchanged.
            if (route.IsStartOfRouteVFR)
            {
                this.RouteDataController.FlightSpecification.FlightRules = new VFRThenIFRFlightRule();
            }
        }

        /// <summary>
        /// Takes the rules from GetFlightRules. Full VFR removes both procedures, VFR-then-IFR
        /// removes only the SID, and IFR-then-VFR removes only the STAR.
        /// </summary>
        public void UpdateFlightRulesForRoute(EFlightRoute route)
        {
            if (route == null)
            {
                return;
            }
            route.FlightRules = GetFlightRules();
            if (route.FlightRules is EVisualFlightRules)
            {
                // Visual Flight Rules dictate VFR Route so we can clear SID AND STAR
                route.RemoveSid();
                route.RemoveStar();
            }
            if (route.FlightRules is VFRThenIFRFlightRule)
            {
                // Visual Flight Rules to Instrument Flight Rules

                //we only remove the departure procedure
                route.RemoveSid();
            }
            if (route.FlightRules is IFRThenVFRFlightRule)
            {
                // Instrument Flight Rules to Visual Flight Rules

                //we only remove the arrival procedure
                route.RemoveStar();
            }
        }

        /// <summary>
        /// Pushes a route's runways into the flight specification and then has the parent re-check
        /// the alternates' departure procedures.
        /// </summary>
        public void UpdateRunwaysFromFlightRoute(EFlightRoute flightRoute)
        {
            if (this.RouteDataController == null)
            {
                return;
            }

            EFlightSpecification flightSpecification = this.RouteDataController.FlightSpecification as EFlightSpecification;
            if (flightSpecification == null || flightRoute == null)
            {
                return;
            }

            // When runway updates are blocked, neither the route's tag nor the runways change.
            if (flightSpecification.ShouldRunwayUpdatesBeBlocked == true)
            {
                return;
            }

            // The route is tagged with this controller's leg before the specification reads it.
            flightRoute.SpecificRuteType = this.GetSpecificRoutetype();
            flightSpecification.UpdateRunwaysFromFlightRoute(flightRoute);
            this.Parent.UpdateAlternateRoutesDepartureProcedure();
        }

        /// <summary>
        /// Set by SelectRoute and by the company-route merge in AddRoutes.
        /// </summary>
        public bool IsSelected
        {
            get { return m_isSelected; }
            set { m_isSelected = value; RaisePropertyChanged(() => IsSelected); }
        }

        private bool m_isSelected = false;

        /// <summary>
        /// Stored on the parent; ShowAllRouteTypesChanged relays its change notifications to this
        /// view model.
        /// </summary>
        public bool ShowAllTypesOfCompanyRoutes
        {
            get
            {
                return Parent.ShowAllTypesOfCompanyRoutes;
            }
            set
            {
                Parent.ShowAllTypesOfCompanyRoutes = value;
            }
        }

        private bool m_IsRouteDownloadInProgress = false;

        /// <summary>
        /// The command re-query is queued on the UI dispatcher instead of running on the thread
        /// that sets the flag.
        /// </summary>
        public bool IsRouteDownloadInProgress
        {
            get { return m_IsRouteDownloadInProgress; }
            set
            {
                m_IsRouteDownloadInProgress = value;
                RaisePropertyChanged(() => IsRouteDownloadInProgress);
                RaisePropertyChanged(() => ShowBusy);
                DispatcherHelper.UIDispatcher.BeginInvoke(
                    (Action)(() => FetchRoutesCommand.RaiseCanExecuteChanged()));
            }
        }

        /// <summary>
        /// False without a controller, flight data controller or user.
        /// </summary>
        public bool ShowBusy
        {
            get
            {
                if (this.RouteDataController == null || this.RouteDataController.FlightDataController == null || this.RouteDataController.FlightDataController.User == null)
                {
                    return false;
                }

                // Example: with the feature on, a download with three routes already listed shows
                // no busy state, while an empty list during a download does. With it off, a
                // running compare alone also shows busy.
                if (ConfigurationHelper.GetConfiguration(this.RouteDataController.FlightDataController.User).Features.CanSelectRouteDuringRouteCompareBool)
                {
                    return (this.AvailableRoutes == null || this.AvailableRoutes.Count == 0) && IsRouteDownloadInProgress;
                }
                else
                {
                    return IsRouteDownloadInProgress || IsRouteCompareInProgress;
                }
            }
        }

        /// <summary>
        /// Set by the compare start and completion handlers; ShowBusy is re-announced with it.
        /// </summary>
        public bool IsRouteCompareInProgress
        {
            get { return m_IsRouteCompareInProgress; }
            set
            {
                m_IsRouteCompareInProgress = value;
                RaisePropertyChanged("IsRouteCompareInProgress");
                this.RaisePropertyChanged(() => ShowBusy);
            }
        }

        private bool m_IsRouteCompareInProgress = false;

        private AutoRouteViewModel m_AutoRouteViewModel = null;
        /// <summary>
        /// Created on first read with the parent's flight data controller; the getter never returns
        /// null.
        /// </summary>
        public AutoRouteViewModel AutoRouteViewModel
        {
            get
            {
                if (m_AutoRouteViewModel == null)
                {
                    m_AutoRouteViewModel = new AutoRouteViewModel(this, Parent.FlightDataController);
                }

                return m_AutoRouteViewModel;
            }
        }

        private EditRouteViewModel m_EditRouteViewModel = null;
        /// <summary>
        /// The RouteEditEnded handler is attached once, when the model is first created.
        /// </summary>
        public EditRouteViewModel EditRouteViewModel
        {
            get
            {
                if (m_EditRouteViewModel == null)
                {
                    m_EditRouteViewModel = new EditRouteViewModel(this);
                    m_EditRouteViewModel.RouteEditEnded += this.EditRouteViewModel_RouteEditEnded;
                }

                return m_EditRouteViewModel;
            }
        }

        private SelectProcedureViewModel m_SelectProcedureViewModel = null;
        /// <summary>
        /// Created on first read. Many procedure methods rely on this getter never returning null.
        /// </summary>
        public SelectProcedureViewModel SelectProcedureViewModel
        {
            get
            {
                if (m_SelectProcedureViewModel == null)
                {
                    m_SelectProcedureViewModel = new SelectProcedureViewModel(this);
                }

                return m_SelectProcedureViewModel;
            }
        }

        private RouteValidationViewModel m_RouteValidationViewModel = null;
        /// <summary>
        /// Created on first read, and filled by ShowValidationWindow before the window opens.
        /// </summary>
        public RouteValidationViewModel RouteValidationViewModel
        {
            get
            {
                if (m_RouteValidationViewModel == null)
                {
                    m_RouteValidationViewModel = new RouteValidationViewModel(this);
                }

                return m_RouteValidationViewModel;
            }
        }

        /// <summary>
        /// Detaches the route handlers before emptying the list, then the edit handler. Reading
        /// EditRouteViewModel here creates it if it was never opened. The commands and the parent
        /// are released last.
        /// </summary>
        public override void Cleanup()
        {
            foreach (EFlightRoute route in this.AvailableRoutes)
            {
                route.CalculatedATCRouteChanged -= this.route_CalculatedATCRouteChanged;
            }

            UpdateAvailableRoutes(ImmutableList<EFlightRoute>.Empty);

            this.EditRouteViewModel.RouteEditEnded -= this.EditRouteViewModel_RouteEditEnded;
            this.EditRouteViewModel?.Cleanup();
            this.SelectProcedureViewModel?.Cleanup();

            ClearCommands();

            Parent = null;
            SaveRouteRequestReceived = null;

            base.Cleanup();
        }

        /// <summary>
        /// Sets every command property created in initCommands to null except
        /// EditSelectedRouteCommand; the lazily created SelectRouteCommand and
        /// RemoveSelectedRouteTypeCommand are not affected either.
        /// </summary>
        private void ClearCommands()
        {
            FetchRoutesCommand = null;
            StartRouteCompareCommand = null;
            SaveRouteCommand = null;
            SaveRouteWithTypeAndVariantCommand = null;
            CancelSaveRouteCommand = null;
            CreateNewRouteCommand = null;
            VisualizeRouteCommand = null;
            ValidateRouteCommand = null;
            GenerateAutoRoute = null;
            LaunchRiskAssessment = null;
            GenerateFastRoutingRouteCommand = null;
            EditRouteCommand = null;
            ToggleShowATCRouteTypeCommand = null;
            SelectSIDSTARCommand = null;
            CommandShowPopupChangeFlightLevel = null;
        }

        public RelayCommand<EFlightRoute> SaveRouteCommand { get; set; }
        public RelayCommand SaveRouteWithTypeAndVariantCommand { get; set; }
        public RelayCommand CancelSaveRouteCommand { get; set; }
        public RelayCommand CreateNewRouteCommand { get; set; }
        public RelayCommand<EFlightRoute> VisualizeRouteCommand { get; set; }
        public ICommand ValidateRouteCommand { get; set; }

        public RelayCommand GenerateAutoRoute { get; set; }

        public RelayCommand LaunchRiskAssessment { get; set; }
        public ICommand GenerateFastRoutingRouteCommand { get; set; }
        public ICommand EditRouteCommand { get; set; }
        public ICommand EditSelectedRouteCommand { get; set; }
        public ICommand ToggleShowATCRouteTypeCommand { get; set; }
        public RelayCommand<EFlightRoute> SelectSIDSTARCommand { get; set; }

        private bool m_IgnoreRouteSelection = false;
        /// <summary>
        /// Read by the flight-level popup's CanExecute.
        /// </summary>
        public bool IgnoreRouteSelection { get => m_IgnoreRouteSelection; set => m_IgnoreRouteSelection = value; }
        /// <summary>
        /// The SID lists are refreshed before each route's SID is checked against the controller's
        /// departure runway. An empty list returns before the refresh.
        /// </summary>
        public void UpdateRoutesDepartureProcedure()
        {
            if (this.AvailableRoutes == null || !this.AvailableRoutes.Any())
            {
                return;
            }

            this.UpdateAvailableDepartureProcedures();

            foreach (EFlightRoute route in this.AvailableRoutes)
            {
                if (route.SID != null)
                {
                    this.UpdateFlightRouteSID(route);
                }
            }
        }

        private void UpdateAvailableDepartureProcedures()
        {
            RefreshSIDs();
        }

        /// <summary>
        /// Each STAR is re-checked against the destination runway first; approaches and
        /// notifications are refreshed once afterwards.
        /// </summary>
        public void UpdateRoutesDestinationRunway()
        {
            if (this.AvailableRoutes == null || !this.AvailableRoutes.Any())
            {
                return;
            }

            foreach (EFlightRoute route in this.AvailableRoutes)
            {
                this.UpdateFlightRouteSTAR(route);
            }

            this.RefreshApproaches();
            this.RaiseAllSidStarPropertyChanged();
        }

        #region Route Type configuration

        /// <summary>
        /// Neither this flag nor the next raises a change notification, so only values set before
        /// binding take effect.
        /// </summary>
        private bool m_VisibleRouteTypeSelector = true;
        public bool VisibleRouteTypeSelector
        {
            get
            {
                return m_VisibleRouteTypeSelector;
            }
            set
            {
                m_VisibleRouteTypeSelector = value;
            }
        }

        private bool m_VisibleShowAllTypesOfCompanyRoutes = true;
        public bool VisibleShowAllTypesOfCompanyRoutes
        {
            get
            {
                return m_VisibleShowAllTypesOfCompanyRoutes;
            }
            set
            {
                m_VisibleShowAllTypesOfCompanyRoutes = value;
            }
        }

        #endregion

        private string _unconfirmedAtcRouteString;

        /// <summary>
        /// Uses a string name for its change notification, unlike most properties here.
        /// </summary>
        public string UnconfirmedATCRouteString
        {
            get
            {
                return _unconfirmedAtcRouteString;
            }
            set
            {
                _unconfirmedAtcRouteString = value;
                RaisePropertyChanged("UnconfirmedATCRouteString");
            }
        }

        /// <summary>
        /// True only while an edit model exists and reports an edit in progress.
        /// </summary>
        public bool IsEditRouteInProgress
        {
            get
            {
                return (this.EditRouteViewModel != null && this.EditRouteViewModel.IsEditRouteInProgress);
            }
        }

        /// <summary>
        /// Base of the load-indicator names, to which "_" and the run's Guid may be appended.
        /// </summary>
        private const string RouteCompareRunning = "ROUTE_COMPARE_RUNNING";
        /// <summary>
        /// Format template with one placeholder; it is a mutable static field.
        /// </summary>
        public static string MANUAL_ROUTE_LOAD_TEMPLATE = "Loading {0}";
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(SpecificRouteTypeModel));

        private Dictionary<Guid, Guid> m_RouteCompareGuidCollection;
        /// <summary>
        /// Guards m_RouteCompareGuidCollection in the register, unregister and any-running helpers.
        /// </summary>
        private object m_RouteCompareGuidCollection_LockObject = new object();

        #region Custom Routes

        /// <summary>
        /// Opens the editor with no route. What happens when the edit ends is decided in
        /// AddOrUpdateEditedRoute.
        /// </summary>
        private void CreateCustomRoute()
        {
            EditRoute(null);
        }

        #endregion

        #region PDP Routes

        /// <summary>
        /// Returns null when the controller has no flight route controller.
        /// </summary>
        public EPDPRoute CreatePDPRoute(EFlightRoute newRoute, string pdpPointIdentifier)
        {
            if (this.RouteDataController.FlightRouteController == null)
            {
                return null;
            }

            return this.RouteDataController.FlightRouteController.CreatePDPRoute(newRoute, pdpPointIdentifier);
        }

        /// <summary>
        /// Removes by equality. A missing route leaves the list as it was, though a new
        /// notification is still raised; the route's handlers stay attached.
        /// </summary>
        public void RemoveRoute(EFlightRoute route)
        {
            if (route != null && AvailableRoutes?.Any() == true)
            {
                var newAvailableRoutes = AvailableRoutes.Remove(route);
                UpdateAvailableRoutes(newAvailableRoutes);
            }
        }

        /// <summary>
        /// Does nothing after Cleanup, when Parent is null.
        /// </summary>
        public void NotifyPDPRouteHasChanged()
        {
            if (this.Parent == null)
            {
                return;
            }

            this.Parent.PDPErrorString = Strings.RouteViewGrid_PDPError_RouteHasChanged;
        }

        #endregion

        #region Map Stuff

        /// <summary>
        /// Draws nothing for routes whose ATC route has not been resolved.
        /// </summary>
        public void DrawDraftRoute(EFlightRoute flightRoute)
        {
            if (flightRoute == null)
            {
                return;
            }

            this.DrawDraftRoute(flightRoute.ResolvedAtcRoute);
        }

        /// <summary>
        /// The parent draws the route for this controller's leg.
        /// </summary>
        public void DrawDraftRoute(ResolvedATCRoute resultResolvedRoute)
        {
            if (resultResolvedRoute == null)
            {
                return;
            }

            Parent.DrawDraftRoute(resultResolvedRoute, GetSpecificRoutetype());
        }

        /// <summary>
        /// The parent clears the draft drawing.
        /// </summary>
        public void ClearDraftRoute()
        {
            Parent.ClearDraftRoute();
        }
        #endregion

        #region SID/STAR selection
        /// <summary>
        /// Applies the SID, STAR and approach picked in the selection window to its route,
        /// re-validates, and always closes the window in finally.
        /// </summary>
        public void EndProcedureSelection()
        {
            if (this.SelectProcedureViewModel.Route == null)
            {
                return;
            }
            
            try
            {
                var sidItem = this.SelectProcedureViewModel.SelectedSID;
                // The controller's selected route goes through the full update, with ATC rebuild
                // and runway changes. Any other route only gets the procedure set directly with a
                // USER source.
                if (this.FlightSelectedRoute == this.SelectProcedureViewModel.Route)
                {
                    this.UpdateSidAfterProcedureSelection(this.SelectProcedureViewModel.Route, sidItem);
                }
                else
                {
                    // If no SID item is selected, this dereference throws and ends in the catch
                    // below, so later procedures are not applied.
                    this.SelectProcedureViewModel.Route.SetSIDWithSource(sidItem.DepartureProcedure, new SidStarSource(ProcedureSourceType.USER));
                }

                var starItem = this.SelectProcedureViewModel.SelectedSTAR;
                if (this.FlightSelectedRoute == this.SelectProcedureViewModel.Route)
                {
                    this.UpdateStarAfterProcedureSelection(this.SelectProcedureViewModel.Route, starItem);
                }
                else
                {
                    this.SelectProcedureViewModel.Route.SetSTARWithSource(starItem.STAR, new SidStarSource(ProcedureSourceType.USER));
                }

                var approachItem = this.SelectProcedureViewModel.SelectedApproach;
                if (this.FlightSelectedRoute == this.SelectProcedureViewModel.Route)
                {
                    this.UpdateApproachAfterProcedureSelection(this.SelectProcedureViewModel.Route, approachItem);
                }
                else
                {
                    this.SelectProcedureViewModel.Route.Approach = approachItem.Approach;
                }

                // While an edit is running, the edit model validates its working copy. Otherwise
                // only the controller's selected route is validated and a recalculation is
                // considered.
                if (this.IsEditRouteInProgress)
                {
                    this.EditRouteViewModel.ValidateRoute();
                }
                else if (this.FlightSelectedRoute == this.SelectProcedureViewModel.Route)
                {
                    this.RouteDataController.ValidateRoute(this.SelectProcedureViewModel.Route);
                    this.RouteDataController.FlightDataController.ConsiderCalculation();
                }
            }
            catch (Exception ex)
            {
                // Any failure is logged and reported to the user; the window still closes through
                // finally.
                s_Log.Debug(@"Exception selecting procedure", ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.ERROR, @"An error occurred during procedure selection. Please make sure that the correct procedures are selected for the entire flight.");
                return;
            }
            finally
            {
                SelectAirportProcedureWindowState = WindowState.Closed;
            }
        }

        /// <summary>
        /// A null item applies no SID with NOT_SET as source. A "no SID" item removes the SID with
        /// USER_REMOVED, and returns early if there was none.
        /// </summary>
        private void UpdateSidAfterProcedureSelection(EFlightRoute route, SIDDisplayItem sidItem)
        {
            if (route == null)
            {
                return;
            }

            SidStarSource selectedSidSource = new SidStarSource(ProcedureSourceType.NOT_SET);

            if (sidItem != null)
            {
                // A changed selection removes the current SID before the new one is applied.
                if (this.SelectProcedureViewModel.Route.SID != null && sidItem.ProcedureIdentifier != this.SelectProcedureViewModel.Route.SID.Identifier)
                {
                    this.SelectProcedureViewModel.Route.RemoveSid();
                }

                if (sidItem is NoSIDDisplayItem)
                {
                    if (route.SID == null)
                        return; // no changed made.

                    selectedSidSource = new SidStarSource(ProcedureSourceType.USER_REMOVED);
                }
                else
                {
                    // Picking the SID that is already set returns without any change.
                    ISidStarWrapper newSid = sidItem.DepartureProcedure;
                    if (route.SID != null && route.SID.Equals(newSid))
                    {
                        return;
                    }

                    // Moves the flight's departure runway to the new SID's runway before the ATC
                    // items are rebuilt.
                    this.UpdateFlightDepartureRunway(newSid);
                    selectedSidSource = new SidStarSource(ProcedureSourceType.USER);
                }
            }

            this.RouteDataController.FlightRouteController.UpdateATCRouteItemsWithDepartureProcedure(route, sidItem == null || sidItem is NoSIDDisplayItem ? null : sidItem.DepartureProcedure, selectedSidSource);
            RaiseAllSidStarPropertyChanged();
        }

        /// <summary>
        /// Mirrors UpdateSidAfterProcedureSelection for the STAR. In addition, the approach is
        /// cleared before the arrival procedure is applied.
        /// </summary>
        private void UpdateStarAfterProcedureSelection(EFlightRoute route, STARDisplayItem starItem)
        {
            if (route == null)
            {
                return;
            }

            SidStarSource selectedStarSource = new SidStarSource(ProcedureSourceType.NOT_SET);

            if (starItem != null)
            {
                if (this.SelectProcedureViewModel.Route.STAR != null && starItem.ProcedureIdentifier != this.SelectProcedureViewModel.Route.STAR.Identifier)
                {
                    this.SelectProcedureViewModel.Route.RemoveStar();
                }

                if (starItem is NoSTARDisplayItem)
                {
                    if (route.STAR == null)
                        return; // no changed made.

                    selectedStarSource = new SidStarSource(ProcedureSourceType.USER_REMOVED);
                }
                else
                {
                    ISidStarWrapper newStar = starItem.STAR;
                    if (route.STAR != null && route.STAR.Equals(newStar))
                    {
                        return;
                    }

                    this.UpdateFlightDestinationRunway(newStar);
                    selectedStarSource = new SidStarSource(ProcedureSourceType.USER);

                }
            }

            // Cleared because the approach depends on the STAR; a new one is applied afterwards in
            // EndProcedureSelection.
            route.Approach = null;

            this.RouteDataController.FlightRouteController.UpdateATCRouteItemsWithArrivalProcedure(route, starItem == null || starItem is NoSTARDisplayItem ? null : starItem.STAR, selectedStarSource);
            RaiseAllSidStarPropertyChanged();
        }

        /// <summary>
        /// Runs nothing during an edit, so editing never moves the flight's runways.
        /// </summary>
        private void UpdateFlightDepartureRunway(ISidStarWrapper departureProcedure)
        {
            if (departureProcedure == null)
            {
                return;
            }

            if (this.IsEditRouteInProgress)
            {
                return;
            }

            if (this.RouteDataController.FlightSpecification != null)
            {
                // Moves the runway only when none is set or the SID belongs to another one; the
                // runway is looked up by the SID's airport and runway identifier.
                if (this.RouteDataController.DepartureRunway == null || this.RouteDataController.DepartureRunway.Identifier != departureProcedure.RunwayIdentifier)
                {
                    var flightspecification = this.RouteDataController.FlightSpecification as EFlightSpecification;
                    ERunway foundRunway = flightspecification.GetRunway(departureProcedure.Airport.Identifier, departureProcedure.RunwayIdentifier);

                    flightspecification.SetDepartureRunway(this.GetSpecificRoutetype(), foundRunway);
                }
            }
        }

        /// <summary>
        /// The same rule as UpdateFlightDepartureRunway, for the STAR and the destination runway.
        /// </summary>
        private void UpdateFlightDestinationRunway(ISidStarWrapper arrivalProcedure)
        {
            if (arrivalProcedure == null)
            {
                return;
            }

            if (this.IsEditRouteInProgress)
            {
                return;
            }

            if (this.RouteDataController.FlightSpecification != null)
            {
                if (this.RouteDataController.DestinationRunway == null || this.RouteDataController.DestinationRunway.Identifier != arrivalProcedure.RunwayIdentifier)
                {
                    var flightspecification = this.RouteDataController.FlightSpecification as EFlightSpecification;
                    ERunway foundRunway = flightspecification.GetRunway(arrivalProcedure.Airport.Identifier, arrivalProcedure.RunwayIdentifier);

                    flightspecification.SetDestinationRunway(this.GetSpecificRoutetype(), foundRunway);
                }
            }
        }

        /// <summary>
        /// A "no approach" item clears the approach, and returns early if there was none. A null
        /// item changes nothing but still raises notifications.
        /// </summary>
        private void UpdateApproachAfterProcedureSelection(EFlightRoute route, ApproachDisplayItem approachItem)
        {
            if (route == null)
            {
                return;
            }
            if (approachItem != null)
            {
                if (approachItem is NoApproachDisplayItem)
                {
                    if (route.Approach == null)
                        return; // no changed made.

                    route.Approach = null;
                }
                else
                {
                    // A trailing DCT is removed once an approach is set.
                    route.Approach = approachItem?.Approach;
                    // If approach ends with a DCT then strip it out of the Atc route
                    if (route.Approach != null && route.ATCRoute.Trim().EndsWith(EFlightRoute.DCTString))
                    {
                        FlightRouteHelperLocator.Helper.RemoveDCTFromEndOfRoute(route);
                    }
                    
                    // Has User Selected a STAR, If Not then update to Runway from Approach
                    if (route.STAR == null)
                    {
                        UpdateRunwaysFromFlightRoute(route);
                        UpdateAlternateRouteMissedApproach(this.RouteDataController, route);
                    }
                    
                    // This runs whenever the configuration flag is on, so without a STAR and with
                    // the flag on, the alternate update runs twice.
                    if (ConfigurationHelper.GetConfiguration(Parent.FlightDataController.User).Features.ShouldUseMissedApproachForAlternateRoutesBool)
                    {
                        UpdateAlternateRouteMissedApproach(this.RouteDataController, route);
                    }
                }
            }
            RaiseAllSidStarPropertyChanged();
        }

        /// <summary>
        /// Closes the window; procedures already applied stay as they are.
        /// </summary>
        public void CancelProcedureSelection()
        {
            SelectAirportProcedureWindowState = WindowState.Closed;
        }

        /// <summary>
        /// Refreshes the SID list once if it is empty, and returns an empty list rather than null
        /// if it is still empty.
        /// </summary>
        public List<ISidStarWrapper> GetAvailableSids()
        {
            if (this.SelectProcedureViewModel == null || this.SelectProcedureViewModel.AvailableSIDs == null || !this.SelectProcedureViewModel.AvailableSIDs.Any())
            {
                RefreshSIDs();
            }

            if (this.SelectProcedureViewModel == null || this.SelectProcedureViewModel.AvailableSIDs == null || !this.SelectProcedureViewModel.AvailableSIDs.Any())
            {
                // Stop processing no Sid list.
                return new List<ISidStarWrapper>();
            }

            return this.SelectProcedureViewModel.AvailableSIDs.Where(s => s.DepartureProcedure != null).Select(s => s.DepartureProcedure).ToList();
        }

        /// <summary>
        /// The same as GetAvailableSids for STARs.
        /// </summary>
        public List<ISidStarWrapper> GetAvailableStars()
        {
            if (this.SelectProcedureViewModel == null || this.SelectProcedureViewModel.AvailableSTARs == null || !this.SelectProcedureViewModel.AvailableSTARs.Any())
            {
                RefreshSTARs();
            }

            if (this.SelectProcedureViewModel == null || this.SelectProcedureViewModel.AvailableSTARs == null || !this.SelectProcedureViewModel.AvailableSTARs.Any())
            {
                // Stop processing no Star list.
                return new List<ISidStarWrapper>();
            }

            return this.SelectProcedureViewModel.AvailableSTARs.Where(s => s.STAR != null).Select(s => s.STAR).ToList();
        }

        /// <summary>
        /// Builds a STAR display item from the route's current STAR so approaches are filtered by
        /// it.
        /// </summary>
        public List<ApproachDisplayItem> GetAvailableApproachItems(EFlightRoute route)
        {
            if (this.SelectProcedureViewModel == null)
            {
                return new List<ApproachDisplayItem>();
            }

            var starItem = new STARDisplayItem()
            {
                STAR = route.STAR,
            };

            return this.SelectProcedureViewModel?.GetAvailableApproaches(RouteDataController.DestinationAirport, route, starItem).ToList();
        }

        /// <summary>
        /// Returns null only when the selection model is missing.
        /// </summary>
        public ApproachDisplayItem GetApproach(IEnumerable<ApproachDisplayItem> availableApproaches, IESIDSTARCalculationSpecification sidstarCalculationOptions)
        {
            return this.SelectProcedureViewModel?.GetApproach(availableApproaches, sidstarCalculationOptions);
        }

        /// <summary>
        /// Uses the route's own SID and STAR runway identifiers rather than the controller's
        /// runways. A null result clears the approach.
        /// </summary>
        public void UpdateApproachForRoute(EFlightRoute route)
        {
            if (route == null)
            {
                return;
            }

            var availableApproaches = this.GetAvailableApproachItems(route);
            var newApproach = this.GetApproach(availableApproaches, this.GetSidStarCalculationSpecification(route.SID?.RunwayIdentifier, route.STAR?.RunwayIdentifier));

            route.Approach = newApproach?.Approach;
        }
        #endregion

        /// <summary>
        /// Reapplies the current flight rules to the selected route, the route being edited and
        /// every listed route. Procedures that do not fit are removed, and only listed routes are
        /// validated.
        /// </summary>
        public void UpdateFlightRulesOnRoutes()
        {
            if (this.SelectedRoute != null)
            {
                this.SelectedRoute.FlightRules = GetFlightRules();
                this.RouteDataController.RemoveInappropriateSidStarForRoute(this.SelectedRoute);
            }

            if (this.EditRouteViewModel != null && this.EditRouteViewModel.RouteToEdit != null)
            {
                this.EditRouteViewModel.RouteToEdit.FlightRules = GetFlightRules();
                this.RouteDataController.RemoveInappropriateSidStarForRoute(this.EditRouteViewModel.RouteToEdit);
            }

            foreach (EFlightRoute route in this.AvailableRoutes)
            {
                if (route != null)
                {
                    route.FlightRules = GetFlightRules();

                    this.RouteDataController.RemoveInappropriateSidStarForRoute(route);
                    this.RouteDataController.ValidateRoute(route);
                }
            }
        }

        /// <summary>
        /// Only null is rejected.
        /// </summary>
        private bool SelectRoute_CanExecute(EFlightRoute routeToSelect)
        {
            return routeToSelect != null;
        }

        /// <summary>
        /// Returns without any change if the controller or its flight data controller is missing.
        /// </summary>
        public void SelectRoute(EFlightRoute routeToSelect)
        {
            if (RouteDataController == null || RouteDataController.FlightDataController == null)
            {
                return;
            }

            // Any running edit is ended before the selection changes.
            EndRouteEdit();

            IsSelected = routeToSelect != null;

            // Send Active Route Change Event
            OnSelectRoute(routeToSelect);

            // Post-selection updates run only for a non-null route.
            if (routeToSelect != null)
            {
                this.AfterRouteSelected();
            }

            // Set last, so the procedure model follows the new selection, including null.
            this.SelectProcedureViewModel.Route = routeToSelect;

        }
    }
}
