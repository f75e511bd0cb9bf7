using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using GalaSoft.MvvmLight.Command;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Controller.RouteDataController;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Represents an edit of the initial route
    /// </summary>
    public class EditRouteViewModel : ASViewModelBase, IRequestFocus
    {
        // Private members
        private List<string> m_SidIdentifiers;
        private List<string> m_StarIdentifiers;
        private EFlightRoute m_RouteToEdit;
        private string m_UnconfirmedATCRouteString;
        private bool m_IsEditRouteInProgress;

        private RelayCommand m_ValidateRouteBeingEditedCommand;
        private RelayCommand m_SelectSidStarCommand;
        private RelayCommand<EFlightRoute> m_EditInFastRoutingCommand;
        private RelayCommand m_EndRouteEditCommand;
        private RelayCommand m_CancelRouteEditCommand;
        private bool m_ShouldIgnoreRouteValidation;

        /// <summary>
        /// Occurs when [focus requested].
        /// </summary>
        public event EventHandler<FocusRequestedEventArgs> FocusRequested;

        /// <summary>
        /// Occurs when route edit ended.
        /// </summary>
        public event EventHandler RouteEditEnded;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="EditRouteViewModel"/> class.
        /// </summary>
        public EditRouteViewModel(SpecificRouteTypeModel parent)
        {
            Parent = parent;
            RouteDataController = parent.RouteDataController;
            var dataManager = NavigationDataManagerAccessor.Instance(RouteDataController.DepartureTime, false);
            Repo = dataManager.Repository;
            RouteParser = new ATCRouteResolverManager(parent.NavLookUpService);
            OnFocusRequested("UnconfirmedATCRouteString");
        }

        #endregion

        #region Private Properties

        private List<string> SidIdentifiers
        {
            get
            {
                if (RouteDataController == null || DepartureAirport == null)
                {
                    return new List<string>();
                }

                // The list is loaded once and cached; it is not reloaded if the departure airport
                // changes later. With no controller or no departure airport an empty list is
                // returned each time and nothing is cached.
                if (m_SidIdentifiers == null)
                {
                    m_SidIdentifiers = Repo.GetSIDListForAirport(DepartureAirport.Identifier, null, false, "")
                        .Select(s => s.Identifier).Distinct().ToList();
                }

                return m_SidIdentifiers;
            }
        }

        private List<string> StarIdentifiers
        {
            get
            {
                if (RouteDataController == null || DestinationAirport == null)
                {
                    return new List<string>();
                }

                // Cached on first use like the SID list, keyed to the destination airport present
                // at that time.
                if (m_StarIdentifiers == null)
                {
                    m_StarIdentifiers = Repo.GetSTARListForAirport(DestinationAirport.Identifier, null, "")
                        .Select(s => s.Identifier).Distinct().ToList();
                }

                return m_StarIdentifiers;
            }
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the route to edit.
        /// </summary>
        /// <value>The route to edit.</value>
        public EFlightRoute RouteToEdit
        {
            get { return m_RouteToEdit; }
            set
            {
                // A newly assigned route always starts with validation enforced again, so an
                // override from a previous route does not carry over.
                ShouldIgnoreRouteValidation = false;
                Set(() => RouteToEdit, ref m_RouteToEdit, value);
                // FlightLevel reads through RouteToEdit, so the binding must be refreshed whenever
                // the route object is replaced.
                RaisePropertyChanged(() => FlightLevel);
            }
        }

        /// <summary>
        /// Gets the original route.
        /// </summary>
        /// <value>The original route.</value>
        public EFlightRoute OriginalRoute { get; private set; }

        /// <summary>
        /// Gets or sets an unconfirmed ATC route string
        /// </summary>
        /// <value>The unconfirmed ATC route string.</value>
        public string UnconfirmedATCRouteString
        {
            [System.Diagnostics.DebuggerStepThrough]
            get { return m_UnconfirmedATCRouteString; }
            [System.Diagnostics.DebuggerStepThrough]
            set
            {
                Set(() => UnconfirmedATCRouteString, ref m_UnconfirmedATCRouteString, value);
                if (RouteToEdit != null)
                {
                    // Any text that differs from the route's string without SID and STAR makes the
                    // stored validation stale, so it is replaced with a fresh state.
                    if (value != RouteToEdit.ATCRouteWithoutSIDSTAR)
                    {
                        RouteToEdit.ValidationState = new ERouteValidationState();
                    }
                }

                // Every keystroke reparses the text and redraws the draft route; the draft is
                // cleared first, so an unresolvable string leaves no drawing.
                ParseATCString(value);
            }
        }

        private string GetSidIdentifierFromAtcRoute(string atcRoute)
        {
            if (string.IsNullOrEmpty(atcRoute)) return string.Empty;

            var route = atcRoute.Trim();

            // A route that starts with the direct marker has no SID, so the first token is not
            // looked up at all.
            if (route.StartsWith(EFlightRoute.DCTString)) return string.Empty;

            // Only the first whitespace separated token can be a SID, and it counts only if it
            // appears among the departure airport's SIDs; for example "ABC1A UN871 XYZ" gives
            // "ABC1A" if that identifier is known, else an empty string.
            var sidId = route.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).FirstOrDefault();
            if (sidId != null && SidIdentifiers.Contains(sidId)) return sidId;

            return string.Empty;
        }

        private string GetStarIdentifierFromAtcRoute(string atcRoute)
        {
            if (string.IsNullOrEmpty(atcRoute)) return string.Empty;

            var route = atcRoute.Trim();

            // Mirror of the SID rule: a trailing direct marker means no STAR, otherwise only the
            // last token is checked against the destination airport's STARs.
            if (route.EndsWith(EFlightRoute.DCTString)) return string.Empty;

            var starId = route.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).LastOrDefault();
            if (starId != null && StarIdentifiers.Contains(starId)) return starId;

            return string.Empty;
        }

        private IATCRouteResolverResult ParsedAtcRoute { get; set; }
        private void ParseATCString(string atcRoute)
        {
            Parent.ClearDraftRoute();

            ParsedAtcRoute = RouteDataController.ParseAtcRoute(atcRoute, RouteDataController.Flightlevel);
            if (ParsedAtcRoute.ResolveSuccess)
                Parent.DrawDraftRoute(ParsedAtcRoute.ResolvedRoute);
        }

        /// <summary>
        /// Gets or sets a value indicating whether an edit of the current route is in progress.
        /// </summary>
        /// <value><c>true</c> if edit route is in progress; otherwise, <c>false</c>.</value>
        public bool IsEditRouteInProgress
        {
            [System.Diagnostics.DebuggerStepThrough]
            get { return m_IsEditRouteInProgress; }
            [System.Diagnostics.DebuggerStepThrough]
            set { Set(() => IsEditRouteInProgress, ref m_IsEditRouteInProgress, value); }
        }

        #endregion

        #region Commands

        /// <summary>
        /// Gets the validate route being edited command.
        /// </summary>
        /// <value>The validate route being edited command.</value>
        public RelayCommand ValidateRouteBeingEditedCommand
        {
            get
            {
                if (m_ValidateRouteBeingEditedCommand == null)
                {
                    m_ValidateRouteBeingEditedCommand = new RelayCommand(ValidateRouteBeingEdited, ValidateRouteBeingEdited_CanExecute);
                }

                return m_ValidateRouteBeingEditedCommand;
            }
        }

        /// <summary>
        /// Gets SelectSidStarCommand command.
        /// </summary>
        /// <value>SelectSidStarCommand.</value>
        public RelayCommand SelectSidStarCommand
        {
            get
            {
                if (m_SelectSidStarCommand == null)
                {
                    m_SelectSidStarCommand = new RelayCommand(SelectSidStar, SelectSidStar_CanExecute);
                }

                return m_SelectSidStarCommand;
            }
        }

        /// <summary>
        /// Gets the edit in fast routing command.
        /// </summary>
        /// <value>The edit in fast routing command.</value>
        public RelayCommand<EFlightRoute> EditInFastRoutingCommand
        {
            get
            {
                if (m_EditInFastRoutingCommand == null)
                {
                    m_EditInFastRoutingCommand = new RelayCommand<EFlightRoute>(EditRouteInFastrouting, EditRouteInFastrouting_CanExecute);
                }

                return m_EditInFastRoutingCommand;
            }
        }

        /// <summary>
        /// Gets the end route edit command.
        /// </summary>
        /// <value>The end route edit command.</value>
        public RelayCommand EndRouteEditCommand
        {
            get
            {
                if (m_EndRouteEditCommand == null)
                {
                    m_EndRouteEditCommand = new RelayCommand(EndRouteEdit, EndRouteEdit_CanExecute);
                }

                return m_EndRouteEditCommand;
            }
        }

        /// <summary>
        /// Gets the cancel route edit command.
        /// </summary>
        /// <value>The cancel route edit command.</value>
        public RelayCommand CancelRouteEditCommand
        {
            get
            {
                if (m_CancelRouteEditCommand == null)
                {
                    m_CancelRouteEditCommand = new RelayCommand(CancelRouteEdit, CancelRouteEdit_CanExecute);
                }

                return m_CancelRouteEditCommand;
            }
        }

        #endregion

        /// <summary>
        /// Gets a value indicating whether show invalid route warning.
        /// </summary>
        /// <value><c>true</c> if show invalid route warning; otherwise, <c>false</c>.</value>
        public Visibility ShowInvalidATCRouteWarning
        {
            get
            {
                if (IsRouteValid(RouteToEdit))
                {
                    return Visibility.Collapsed;
                }

                return Visibility.Visible;
            }
        }

        /// <summary>
        /// Gets or sets ShouldIgnoreRouteValidation.
        /// </summary>
        /// <value>ShouldIgnoreRouteValidation.</value>
        public bool ShouldIgnoreRouteValidation
        {
            [System.Diagnostics.DebuggerStepThrough]
            get { return m_ShouldIgnoreRouteValidation; }
            [System.Diagnostics.DebuggerStepThrough]
            set { Set(() => ShouldIgnoreRouteValidation, ref m_ShouldIgnoreRouteValidation, value); }
        }

        /// <summary>
        /// Starts the route edit.
        /// </summary>
        public void StartRouteEdit(EFlightRoute originalRoute)
        {
            Parent.ClearDraftRoute();
            IsEditRouteInProgress = true;
            OriginalRoute = originalRoute;

            if (originalRoute == null)
            {
                // Without an original route the edit starts from a direct route, which is not
                // validated below.
                RouteToEdit = GetRouteFromATCRoute(EFlightRoute.DCTString);
                UnconfirmedATCRouteString = EFlightRoute.DCTString;
            }
            else
            {
                RouteToEdit = GetRouteFromATCRoute(originalRoute.ATCRoute);
                if (RouteToEdit != null)
                {
                    // The procedures and their sources are copied from the original so manual choices
                    // survive rebuilding the route from its ATC string.
                    RouteToEdit.SetSIDWithSource(originalRoute.SID, originalRoute.SidSource);
                    RouteToEdit.SetSTARWithSource(originalRoute.STAR, originalRoute.StarSource);
                    RouteToEdit.Approach = originalRoute.Approach;
                }
                // The text box holds the route without SID and STAR; the procedures are kept on
                // the route object.
                UnconfirmedATCRouteString = originalRoute.ATCRouteWithoutSIDSTAR;
            }

            if (RouteToEdit != null && !RouteToEdit.IsDirectRoute)
            {
                ValidateRoute(RouteToEdit);
            }

            OnFocusRequested("UnconfirmedATCRouteString");
        }

        protected void OnFocusRequested(string propertyName)
        {
            FocusRequested?.Invoke(this, new FocusRequestedEventArgs(propertyName));
        }

        #region Private Properties

        private CRouteDataController RouteDataController { get; }

        private NavigationRepository Repo { get; }

        /// <summary>
        /// Gets the parser.
        /// </summary>
        /// <value>The parser.</value>
        public ATCRouteResolverManager RouteParser { get; }

        private SpecificRouteTypeModel Parent { get; }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets or sets the FlightLevel.
        /// </summary>
        /// <value>The flight level.</value>
        public int FlightLevel
        {
            get => RouteToEdit?.FlightLevel ?? 0;
            set
            {
                if (RouteToEdit == null) return;

                RouteToEdit.FlightLevel = value;
                RaisePropertyChanged("FlightLevel");
            }
        }

        /// <summary>
        /// Gets the departure airport.
        /// </summary>
        /// <value>The departure airport.</value>
        public IAirport DepartureAirport => RouteDataController?.DepartureAirport;

        /// <summary>
        /// Gets the destination airport.
        /// </summary>
        /// <value>The destination airport.</value>
        public IAirport DestinationAirport => RouteDataController?.DestinationAirport;

        /// <summary>
        /// Gets the flight rules.
        /// </summary>
        /// <value>The flight rules.</value>
        public IEFlightRules FlightRules => RouteToEdit?.FlightRules;

        #endregion

        /// <summary>
        /// Called when [route edit ended].
        /// </summary>
        /// <param name="hasRouteChanged">if set to <c>true</c> [has route changed].</param>
        private void OnRouteEditEnded(bool hasRouteChanged)
        {
            RouteEditEnded?.Invoke(this, new RouteEditEndedEventArgs(hasRouteChanged));
        }

        private EFlightRoute GetRouteFromATCRoute(string atcRoute)
        {
            var dataController = RouteDataController;
            if (dataController == null || dataController.FlightDataController == null || dataController.FlightDataController.FlightSpec == null)
                return null;

            EFlightRoute routeResult = null;
            if (dataController is CPDPRouteDataController && dataController.FlightDataController.FlightSpec.PDPPoint != null)
            {
                routeResult = dataController.FlightRouteController.CreatePDPRoute(dataController.GetFlightRules(), atcRoute,
                    dataController.FlightDataController.FlightSpec.PDPPoint.Identifier);
            }
            else
            {
                routeResult = dataController.FlightRouteController.CreateFlightRoute(dataController.GetFlightRules(), atcRoute);
            }
            routeResult.FlightLevel = dataController.Flightlevel;
            routeResult.FlightRules = Parent.GetFlightRules();

            return routeResult;
        }

        private void EndRouteEdit()
        {
            Parent.ClearDraftRoute();

            // Exit and save the edited route
            if (RouteToEdit == null)
                return;

            var route = RouteToEdit;
            // The typed string is applied before validating, since the route object may not yet
            // reflect the latest text.
            UpdateATCRouteItems(route, UnconfirmedATCRouteString);

            Parent.UpdateAlternateRouteMissedApproach(RouteDataController, route);

            ValidateRoute(route);
            // The edit stays open on an invalid route unless the user chose to ignore validation;
            // the draft route has already been cleared either way.
            if (!IsRouteValid(route) && !ShouldIgnoreRouteValidation)
                return;

            OnRouteEditEnded(true);
        }

        /// <summary>
        /// Updates the ATC route items.
        /// </summary>
        /// <param name="route">The route.</param>
        /// <param name="unconfirmedAtcRouteString">The unconfirmed ATC route string.</param>
        private void UpdateATCRouteItems(EFlightRoute route, string unconfirmedAtcRouteString)
        {
            if (route == null)
                return;

            // store the current SID and STAR and proc. sources which will be used to reassign
            var sid = route.SID;
            var sidSource = route.SidSource;
            var star = route.STAR;
            var starSource = route.StarSource;
            var approach = route.Approach;

            //  store the SID from the route string
            var sidIdentifier = GetSidIdentifierFromAtcRoute(unconfirmedAtcRouteString);
            //  if we really have a SID
            if (!string.IsNullOrEmpty(sidIdentifier))
            {
                // check whether it differs from the currently assigned SID
                if (route.SID == null || (route.SID != null && route.SID.Identifier != sidIdentifier))
                {
                    //  get the list of SIDs for the departure airport
                    var sidList = Parent.GetAvailableSids();
                    //  check if we have assigned SID in the list (or better - is the SID valid)
                    if (sidList.Any(a => a != null && a.Identifier == sidIdentifier))
                    {
                        // Clearing the saved SID and source marks that the SID now comes from the
                        // route string, which the restore step after the controller update depends
                        // on.
                        sid = null;
                        sidSource = null;
                        var sidToAssign = sidList.FirstOrDefault(s => s.Identifier == sidIdentifier);
                        route.SetSID(sidToAssign, new SidStarSource(ProcedureSourceType.AutoSelect));
                    }
                    //  if not ...  INVALID SID and hence ...
                    //  clear the selected SID
                    else
                    {
                        route.RemoveSid();
                    }
                }
            }
            var starIdentifier = GetStarIdentifierFromAtcRoute(unconfirmedAtcRouteString);
            //  if we really have a STAR
            if (!string.IsNullOrEmpty(starIdentifier))
            {
                // check whether it differs from the currently assigned STAR
                if (route.STAR == null || (route.STAR != null && route.STAR.Identifier != starIdentifier))
                {
                    //  get the list of STARs for the destination airport
                    var starList = Parent.GetAvailableStars();
                    //  check if we have assigned STAR in the list (or better - is the STAR valid)
                    if (starList.Any(a => a != null && a.Identifier == starIdentifier))
                    {
                        // Clearing the saved STAR and source marks that the STAR now comes from
                        // the route string; the approach is then updated to fit the new STAR.
                        star = null;
                        starSource = null;
                        var starToAssign = starList.FirstOrDefault(s => s.Identifier == starIdentifier);
                        route.SetSTAR(starToAssign, new SidStarSource(ProcedureSourceType.AutoSelect));
                        UpdateApproach(route);
                    }
                    //  if not ...  INVALID STAR and hence ...
                    //  clear the selected STAR
                    else
                    {
                        route.RemoveStar();
                    }
                }
            }

            // This runs after the SID and STAR were assigned from the string, so the controller
            // rebuilds the route items with those procedures in place; the steps below then undo
            // any change it made to them.
            RouteDataController.UpdateATCRouteItems(route, unconfirmedAtcRouteString, true, true);

            // The locals sid and sidSource are null only when the block above replaced the SID
            // from the string; in that case the replaced SID is kept, restated as AutoSelect if
            // the string still carries a SID. Otherwise the SID saved before the update is
            // restored, unless the string starts with DCT, which clears it as a manual choice.
            if ((sid == null && sidSource == null && route.SID != null))
            {
                if (RouteDataController.DoesATCRouteContainSID(unconfirmedAtcRouteString))
                {
                    //  Set the current SID again taking into account its source
                    route.SetSID(route.SID, new SidStarSource(ProcedureSourceType.AutoSelect));
                }
            }
            else if (unconfirmedAtcRouteString.TrimStart().StartsWith("DCT"))
            {
                route.RemoveSid(new SidStarSource(ProcedureSourceType.Manual));
            }
            else
            {
                //  Set the current SID back again taking into account its source
                route.SetSID(sid, sidSource);
            }
            
            // Same rule as for the SID: a STAR taken from the string is kept and marked
            // AutoSelect, a trailing DCT clears it manually along with the saved approach, and in
            // every other case the STAR held before the update is put back.
            if ((star == null && starSource == null && route.STAR != null))
            {
                if (RouteDataController.DoesATCRouteContainSTAR(unconfirmedAtcRouteString))
                {
                    //  Set the current STAR again taking into account its source
                    route.SetSTAR(route.STAR, new SidStarSource(ProcedureSourceType.AutoSelect));
                }
            }
            else if (unconfirmedAtcRouteString.TrimEnd().EndsWith("DCT"))
            {
                route.RemoveStar(new SidStarSource(ProcedureSourceType.Manual));
                approach = null;
            }
            else
            {
                //  Set the current STAR back again taking into account its source
                route.SetSTAR(star, starSource);
            }

            //  if (again for a reason) the approach shall be reset (STAR removed and not set in the string) and the approach was set
            //  just set the approach again (for a reason - non empty approach has priority in assigning SID and STAR)
            if (route.Approach == null && route.STAR == null && approach != null)
            {
                route.Approach = approach;
            }
        }

        private void UpdateApproach(EFlightRoute route)
        {
            if (route == null)
                return;

            Parent.UpdateApproachForRoute(route);
        }


        private bool IsRouteValid(EFlightRoute route)
        {
            // A missing route or missing validation state counts as valid, so no warning is shown
            // before anything has been validated.
            if (route == null || route.ValidationState == null)
                return true;

            // For the PDP controller a positive NAV check alone is enough; otherwise, and when it
            // is not set or false, the general IsValid flag decides, and an unset flag counts as
            // invalid.
            if (RouteDataController is CPDPRouteDataController)
            {
                if (route.ValidationState.IsNAVValid.HasValue)
                {
                    if (route.ValidationState.IsNAVValid.Value)
                    {
                        return true;
                    }
                }
            }
            if (route.ValidationState.IsValid.HasValue)
            {
                if (route.ValidationState.IsValid.Value)
                {
                    return true;
                }
            }
            return false;
        }

        private void CheckAtcRoute(EFlightRoute route)
        {
            if (route == null) return;

            var flightDataController = RouteDataController.FlightDataController;
            if (flightDataController == null || flightDataController.FlightSpec == null)
                return;

            string reason = "";
            // A failing string check marks the edited route invalid with the reason; the full
            // validation below still runs afterwards.
            if (!RouteDataController.IsAtcRouteValid(route, UnconfirmedATCRouteString, out reason))
            {
                RouteToEdit.ValidationState.SetStates(false, null, $"The ATC route string entered is not valid - {reason}", string.Empty);
            }
        }

        /// <summary>
        /// Validates the route
        /// </summary>
        public void ValidateRoute()
        {
            ValidateRoute(RouteToEdit);
        }

        private void ValidateRoute(EFlightRoute route, bool showValidationWindowOnError = false)
        {
            if (RouteDataController == null || route == null)
                return;

            CheckAtcRoute(route);

            // With the flag set, validation goes through the parent, which can show the validation
            // window; otherwise the controller validates without any window.
            if (showValidationWindowOnError)
            {
                Parent.ValidateRoute(route);
            }
            else
            {
                RouteDataController.ValidateRoute(route);
            }

            // Both notifications are needed because validation changes the state inside the route
            // without replacing the route itself.
            RaisePropertyChanged(() => RouteToEdit);
            RaisePropertyChanged(() => ShowInvalidATCRouteWarning);
        }

        #region Command methods

        private bool EndRouteEdit_CanExecute()
        {
            return RouteToEdit != null;
        }

        /// <summary>
        /// Validates the route being edited.
        /// </summary>
        private void ValidateRouteBeingEdited()
        {
            UpdateATCRouteItems(RouteToEdit, UnconfirmedATCRouteString);
            ValidateRoute(RouteToEdit, true);
        }

        private bool ValidateRouteBeingEdited_CanExecute()
        {
            return RouteToEdit != null;
        }

        /// <summary>
        /// Show the Select Sid Star form
        /// </summary>
        private void SelectSidStar()
        {
            UpdateATCRouteItems(RouteToEdit, UnconfirmedATCRouteString);
            Parent.ShowSelectSIDSTARWindow(RouteToEdit);
        }

        private bool SelectSidStar_CanExecute()
        {
            return true;
        }

        /// <summary>
        /// Edits the route in fastrouting.
        /// </summary>
        private void EditRouteInFastrouting(EFlightRoute route)
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    Parent.IsFastroutingInProgress = true;

                    //  When user manually modifes ATC route string then he enables the end route edit without pressing the validation (ATC route string is not update - this is to fix)
                    UpdateATCRouteItems(RouteToEdit, UnconfirmedATCRouteString);

                    //  Get the fast routed route without any changes
                    var fastRoutedRoute = RouteDataController.EditRouteInFastrouting(RouteToEdit);
                    if (fastRoutedRoute == null)
                        return;

                    // With the PDP controller the result is rebuilt as a PDP route around the
                    // flight's PDP point.
                    var dataController = RouteDataController as CPDPRouteDataController;
                    if (dataController != null && dataController.FlightDataController.FlightSpec.PDPPoint != null)
                    {
                        EFlightSpecification efs = dataController.FlightDataController.FlightSpec;
                        fastRoutedRoute = Parent.CreatePDPRoute(fastRoutedRoute, efs.PDPPoint.Identifier);
                    }

                    // Replacing the route resets ShouldIgnoreRouteValidation, and setting the text
                    // reparses and redraws the new route.
                    RouteToEdit = fastRoutedRoute;
                    UnconfirmedATCRouteString = RouteToEdit.ATCRouteWithoutSIDSTAR;

                    ValidateRoute(RouteToEdit);
                }
                catch (Exception ex)
                {
                    throw ex;
                }
                finally
                {
                    // Always cleared, even on failure or a null result, so the fast routing
                    // command can become available again.
                    Parent.IsFastroutingInProgress = false;
                }
            }
        }

        private bool EditRouteInFastrouting_CanExecute(EFlightRoute route)
        {
            if (route == null)
                return false;

            // Blocks a second run while one is still in progress.
            if (Parent.IsFastroutingInProgress)
                return false;

            if (RouteDataController.FlightDataController.FlightSpec == null)
                return false;
            
            return true;
        }

        /// <summary>
        /// Cancels the route edit.
        /// </summary>
        private void CancelRouteEdit()
        {
            Parent.ClearDraftRoute();
            IsEditRouteInProgress = false;
            // Dropping the route disables the end, validate and cancel commands, since they all
            // require a route.
            RouteToEdit = null;
            OnRouteEditEnded(false);
        }

        private bool CancelRouteEdit_CanExecute()
        {
            return RouteToEdit != null;
        }

        #endregion

        /// <summary>
        /// When overridden in a derived class, cleans up an instance of <see cref="ASViewModelBase"/>.
        /// </summary>
        public override void Cleanup()
        {
            // Dropping the cached commands makes the getters create new ones if they are read
            // again after cleanup.
            m_ValidateRouteBeingEditedCommand = null;
            m_EditInFastRoutingCommand = null;
            m_EndRouteEditCommand = null;
            m_CancelRouteEditCommand = null;
            m_SelectSidStarCommand = null;
            base.Cleanup();
        }
    }
}
