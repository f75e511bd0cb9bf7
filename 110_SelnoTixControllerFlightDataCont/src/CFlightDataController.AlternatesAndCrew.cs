/*
 * Keeps a flight's alternate airports, dispatcher, crew and flight identity in step with its
 * flight specification. UpdateAlternates recalculates standard alternates and then builds routes
 * to each standard alternate and to ALT1 and ALT2 from company route data. It compares the current
 * destination with remembered destination fields so that routes are only rebuilt after the
 * destination changes, and it publishes results through change events. The dispatcher name comes
 * from a fixed chain of sources and is written to a temp file when set. PIC and FO read and write
 * the aircraft structure's crew compartment list, and the flight number, commercial flight number
 * and aircraft setters wrap their changes in a property transaction that is committed after
 * dependent values are recomputed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Principal;
using SelnoTix.Business.Logic.Aviation.Route;
using SelnoTix.Controller.DataController;
using SelnoTix.Controller.FlightDataController.ExtensionMethods;
using SelnoTix.Controller.FlightDataController.FlightPlanningUseCase;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.StandardAlternate;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.WelnoRex;
using SelnoTix.Utility.ASUnits;
using ASConfiguration;
using ConfigurationUtilities;
using SelnoTix.Business.Configuration.Model;

namespace SelnoTix.Controller.FlightDataController
{
    public partial class CFlightDataController : CThreadedDataController, IObserver, IFlightDataController
    {
        #region Alternate

        /// <summary>
        /// Runs three route passes in order: standard alternate routes, then the ALT1 route, then
        /// the ALT2 route. The remembered destination fields are only advanced inside the ALT1 and
        /// ALT2 branches. While ALT1 is null, lastDestinationAirportUsedForStandardAlternate is
        /// never updated, so the standard alternate routes are rebuilt on every call.
        /// </summary>
        private void UpdateAlternates()
        {
            // Receives the remembered destinations before this method overwrites them further
            // down, so it sees the values left by the previous run.
            StandardAlternateManager.Recalculate(FlightSpec, lastDestinationAirportUsedForStandardAlternate , lastDestinationAirportUsedForStandardAlternate2);
            // The change event is raised before runway selections are refreshed and before any
            // alternate route is built, so handlers see the new alternates without their routes
            // yet.
            RaiseAlternateAirportChanged();
            UpdateRunwaySelections();

            FeaturesSettings FS;

            // The features are read from the user's configuration on every call, so a changed
            // setting applies at the next update without any cached copy.
            FS = ConfigurationHelper.GetConfiguration(base.User).Features;

            // These three flags are copied into every SID/STAR calculation specification built
            // below, for the standard alternates as well as for ALT1 and ALT2.
            bool ShouldAddApproachEnrouteTransitionsToSTARList = FS.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
            bool ShouldAlwaysConnectApproachesToStars = FS.ShouldAlwaysConnectApproachesToStarsBool;
            bool ShouldUseMissedApproachForAlterate = FS.ShouldUseMissedApproachForAlternateRoutesBool;

            // Automatically add routes to the standard alternate airports
            if (lastDestinationAirportUsedForStandardAlternate != FlightSpec.DestinationAirport &&
                FlightSpec.StandardAlternateAirportList.Any() &&
                RouteManager != null && RouteManager.GetCompanyRouteRepository(User) != null)
            {
                // A fresh list is built on each pass and replaces StandardAlternateATCRouteList as
                // a whole. Routes from an earlier destination are dropped, and an alternate whose
                // lookup fails or yields no ATC route is simply left out.
                var standardAlternateRoutes = new List<EFlightRoute>();
                foreach (var standardRoutes in FlightSpec.StandardAlternateAirportList)
                {
                    // The try is per alternate, so one failing alternate only skips itself. Its
                    // error is logged at debug level only.
                    try {
                        // Empty runway identifiers mean no runway is fixed at either end of a
                        // standard alternate route.
                        var calculationSpec = FlightSpec.GetSidStarCalculationSpecification(string.Empty, string.Empty);
                        calculationSpec.ShouldAlwaysConnectApproachesToStars = ShouldAlwaysConnectApproachesToStars;
                        calculationSpec.ShouldAddApproachEnrouteTransitionsToSTARList = ShouldAddApproachEnrouteTransitionsToSTARList;
                        calculationSpec.ShouldUseMissedApproachForAlternateRoutes = ShouldUseMissedApproachForAlterate;
                        // No-use SIDs come from the destination, which is the departure end of the
                        // alternate leg. No-use STARs come from the alternate airport itself.
                        var noUseSids = FlightSpec.GetNoUseSids(FlightSpec.DestinationAirport);
                        var noUseStars = FlightSpec.GetNoUseStars(standardRoutes.AlternateAirport);
                        // The via/not-via constraints and the navigation database, opened for
                        // DepartureTime, are fetched again for each alternate in the loop.
                        var viaNotViaConstraints = GetViaNotViaData(FlightSpec).ToList();
                        NavigationManager navigationDatabase = NavigationDataManagerAccessor.Instance(DepartureTime, true);
                        var viaPoints = viaNotViaConstraints.GetViaPoints(navigationDatabase);
                        var notViaPoints = viaNotViaConstraints.GetNotViaPoints(navigationDatabase);
                        // "Y" is the same value that RouteToALT1 and RouteToALT2 use further down
                        // to ask for an automatically chosen route instead of a named one.
                        var route = FlightRouteExtensionMethods.GetFirstStandardAlternateRoute(
                                SpecificRouteType.StandardAlternate, 
                                false,
                                FlightSpec, 
                                "Y",
                                FlightSpec.DestinationAirport,
                                standardRoutes.AlternateAirport,
                                RouteManager,
                                UserSettings,
                                FlightCalculator,
                                calculationSpec,
                                noUseSids,
                                noUseStars,
                                viaPoints,
                                notViaPoints);

                        // A route without an ATC route string is treated like no route and is not
                        // stored.
                        if (route != null && !String.IsNullOrEmpty(route.ATCRoute))
                        {
                            standardAlternateRoutes.Add(route);
                        }
                    } catch (Exception e) {
                        m_log.DebugFormat("StandardAlternateATCRouteList: {0}", e.Message);
                    }
                }
                FlightSpec.StandardAlternateATCRouteList = standardAlternateRoutes;
            }
            // Automatically add a route from the destination airport to the ALT1 airport
            
            if (FlightSpec.ALT1 != null)
            {
                // if destination airport is changed recalculate alternierte route 
                if (lastDestinationAirportUsedForStandardAlternate != FlightSpec.DestinationAirport ||
                    lastDestinationAirportUsedForAlternate != FlightSpec.DestinationAirport)
                {
                    // Both fields are advanced before the lookup runs. A failed lookup is
                    // therefore not retried for the same destination, and the standard alternate
                    // check above is also satisfied on later calls.
                    lastDestinationAirportUsedForStandardAlternate = FlightSpec.DestinationAirport;
                    lastDestinationAirportUsedForAlternate = FlightSpec.DestinationAirport;

                    // RouteToALT1 is a one-shot request: it is cleared further down after one
                    // attempt, whether the lookup succeeds, fails, or is skipped because no
                    // company route repository exists.
                    if (!String.IsNullOrEmpty(FlightSpec.RouteToALT1))
                    {
                        if (RouteManager != null && RouteManager.GetCompanyRouteRepository(User) != null)
                        {
                            // When no runway is selected, an empty identifier is used, so the
                            // calculation runs without a runway constraint at that end.
                            var destinationRwyIdentifier = FlightSpec.DestinationRunway == null ? string.Empty : FlightSpec.DestinationRunway.Identifier;
                            var alternateRwyIdentifier = FlightSpec.ALT1Runway == null ? string.Empty : FlightSpec.ALT1Runway.Identifier;
                            var calculationSpec = FlightSpec.GetSidStarCalculationSpecification(destinationRwyIdentifier, alternateRwyIdentifier);
                            calculationSpec.ShouldAlwaysConnectApproachesToStars = ShouldAlwaysConnectApproachesToStars;
                            calculationSpec.ShouldAddApproachEnrouteTransitionsToSTARList = ShouldAddApproachEnrouteTransitionsToSTARList;
                            calculationSpec.ShouldUseMissedApproachForAlternateRoutes = ShouldUseMissedApproachForAlterate;
                            var noUseSids = FlightSpec.GetNoUseSids(FlightSpec.DestinationAirport);
                            var noUseStars = FlightSpec.GetNoUseStars(FlightSpec.ALT1);

                            var alternate1Route = GetShortestCompanyRoute(
                                SpecificRouteType.Alternate1,
                                FlightSpec.RouteToALT1,
                                RouteManager,
                                FlightSpec,
                                FlightSpec.DestinationAirport,
                                FlightSpec.ALT1,
                                calculationSpec,
                                noUseSids,
                                noUseStars
                                );
                            // On failure only a warning is logged. SelectedRouteToAlternate1 keeps
                            // its previous value and no route change event is raised.
                            if (alternate1Route == null)
                            {
                                String errorMessage = String.Empty;
                                // The comparison is case-sensitive, so only an exact "Y" gets the
                                // automatic-route message. Any other text is reported as a named
                                // route.
                                if (FlightSpec.RouteToALT1.Equals("Y"))
                                {
                                    errorMessage = "Route to ALTN1 could no be automatically added. " +
                                                        "Check that a valid route exist in the company - " +
                                                        "No route or route with distance = 0 in Company Route database!";
                                }
                                else
                                {
                                    errorMessage = "Route to ALTN1 <" + FlightSpec.RouteToALT1 + "> could no be added. " +
                                                        "Check that the named route exist in the company routes and that it is Valid";
                                }

                                m_log.Warning(errorMessage);
                            }
                            else
                            {
                                // A fresh resolver result is passed by reference for
                                // SetResolvedRoute to fill. Nothing in this method reads it
                                // afterwards.
                                SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver.IATCRouteResolverResult routeResolverResult = new SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver.ATCRouteResolverResult();
                                FlightRouteExtensionMethods.SetResolvedRoute(FlightSpec.DepartureTime, FlightSpec.User, alternate1Route, ref routeResolverResult);
                                // The selected route is stored before the event is raised, so
                                // handlers reading SelectedRouteToAlternate1 see the new route.
                                SelectedRouteToAlternate1 = alternate1Route;
                                RaiseRouteChangedEvent(alternate1Route, SpecificRouteType.Alternate1);
                                
                                //performance measurement
                                PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.Intermediate, string.Format("Select automatically ALT1 route - '{0}'", alternate1Route.ATCRoute), "");
                            }

                        }
                        // The request is cleared here so that a later call with an unchanged
                        // destination does not repeat the lookup.
                        FlightSpec.RouteToALT1 = null;
                    }
                }
            }
            // This runs on every call, even when no ALT1 route was looked up or changed.
            UpdateAlt1LocalTime();
            
            // Automatically add a route from the destination airport to the ALT2 airport
            

            if (FlightSpec.ALT2 != null)
            {
                // if destination airport is changed recalculate alternate route 
                if (lastDestinationAirportUsedForStandardAlternate2 != FlightSpec.DestinationAirport ||
                    lastDestinationAirportUsedForAlternate2 != FlightSpec.DestinationAirport)
                {
                    // These fields are separate from the ALT1 fields, so ALT1 and ALT2 each track
                    // on their own whether the destination changed.
                    lastDestinationAirportUsedForStandardAlternate2 = FlightSpec.DestinationAirport;
                    lastDestinationAirportUsedForAlternate2 = FlightSpec.DestinationAirport;

                    if (!String.IsNullOrEmpty(FlightSpec.RouteToALT2))
                    {
                        if (RouteManager != null && RouteManager.GetCompanyRouteRepository(User) != null)
                        {
                            IAirport sourceAirport = FlightSpec.DestinationAirport;
                            string destinationRwyIdentifier = FlightSpec.DestinationRunway == null ? string.Empty : FlightSpec.DestinationRunway.Identifier;
                            // For a NONJAR calculation with an ALT1 set, the ALT2 route starts at
                            // ALT1 and uses ALT1's runway. For example, with destination D, ALT1 A
                            // and ALT2 B, the route is A to B instead of D to B. No-use SIDs then
                            // come from A.
                            if (FlightSpec.UseNONJARCalculation && FlightSpec.ALT1 != null)
                            {
                                sourceAirport = FlightSpec.ALT1;
                                destinationRwyIdentifier = FlightSpec.ALT1Runway == null ? string.Empty : FlightSpec.ALT1Runway.Identifier;
                            }

                            var alternateRwyIdentifier = FlightSpec.ALT2Runway == null ? string.Empty : FlightSpec.ALT2Runway.Identifier;
                            var calculationSpec = FlightSpec.GetSidStarCalculationSpecification(destinationRwyIdentifier, alternateRwyIdentifier);
                            calculationSpec.ShouldAlwaysConnectApproachesToStars = ShouldAlwaysConnectApproachesToStars;
                            calculationSpec.ShouldAddApproachEnrouteTransitionsToSTARList = ShouldAddApproachEnrouteTransitionsToSTARList;
                            calculationSpec.ShouldUseMissedApproachForAlternateRoutes = ShouldUseMissedApproachForAlterate;
                            var noUseSids = FlightSpec.GetNoUseSids(sourceAirport);
                            var noUseStars = FlightSpec.GetNoUseStars(FlightSpec.ALT2);

                            var alternate2Route = GetShortestCompanyRoute(
                                SpecificRouteType.Alternate2,
                                FlightSpec.RouteToALT2,
                                RouteManager,
                                FlightSpec,
                                sourceAirport,
                                FlightSpec.ALT2,
                                calculationSpec,
                                noUseSids,
                                noUseStars
                                );
                            // As with ALT1, a failure only logs a warning and leaves
                            // SelectedRouteToAlternate2 unchanged.
                            if (alternate2Route == null)
                            {
                                string errorMessage = "Standard alternates - Error occurred while trying to automatically add a route";
                                string logMessage = "";
                                if (FlightSpec.RouteToALT2.Equals("Y"))
                                {
                                    // logMessage is built from the base text before errorMessage
                                    // is reformatted. Only logMessage is logged.
                                    logMessage = string.Format("{0} to alternate2 - No route or route with distance = 0 in Company Route database!", errorMessage);
                                    errorMessage = string.Format("{0} to alternate2 - See errorlog", errorMessage);
                                }
                                else
                                {
                                    // For a named route, the logged text includes that name. With
                                    // RouteToALT2 set to "ABC", the log reads "Standard alternates
                                    // - Error occurred while trying to automatically add a route
                                    // <ABC> to alternate2 - Unknown".
                                    errorMessage = string.Format("{0} <{1}> to alternate2 - Unknown", errorMessage, FlightSpec.RouteToALT2);
                                    logMessage = errorMessage;
                                }

                                m_log.Warning(logMessage);
                            }
                            else
                            {
                                SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver.IATCRouteResolverResult routeResolverResult = new SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver.ATCRouteResolverResult();
                                FlightRouteExtensionMethods.SetResolvedRoute(FlightSpec.DepartureTime, FlightSpec.User, alternate2Route, ref routeResolverResult);
                                SelectedRouteToAlternate2 = alternate2Route;
                                RaiseRouteChangedEvent(alternate2Route, SpecificRouteType.Alternate2);

                                //performance measurement
                                PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.Intermediate, string.Format("Select automatically ALT2 route - '{0}'", alternate2Route.ATCRoute), "");
                            }
                        }
                        // Cleared after one attempt, in the same way as RouteToALT1.
                        FlightSpec.RouteToALT2 = null;
                    }
                }
            }
            // Like the ALT1 local time update, this runs on every call.
            UpdateAlt2LocalTime();
        }


        /// <summary>
        /// Flattens the AlternateAirports of every standard alternate entry into one list, in entry
        /// order and without removing duplicates. Any exception sets m_IsStandardAlternatesAvaiable
        /// to false. From then on every call returns an empty list without trying again, and the
        /// user is warned once per failure.
        /// </summary>
        public IEnumerable<IAirport> GetStandardAlternateList() {
            var result = new List<IAirport>();
            try
            {
                if (m_IsStandardAlternatesAvaiable)
                {
                    var standardAlternates = StandardAlternateManager.GetStandardAlternateAirports(FlightSpec);
                    if (standardAlternates == null || !standardAlternates.Any())
                    {
                        // The early return and the unavailable state both give an empty list,
                        // never null.
                        return result;
                    }

                    foreach (var sa in standardAlternates)
                    {
                        result.AddRange(sa.AlternateAirports);
                    }
                }
            }
            catch (MStandardAlternateInvalidDataException ex)
            {
                // The message is tagged with the flight's unique id. FlightSpec?.UniqueId passes
                // null when no flight specification is loaded.
                CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.Warning, "Standard alternate file contains invalid data. No standard alternates will be available", FlightSpec?.UniqueId);
                m_log.Debug("Found invalid stdalt data", ex);
                m_IsStandardAlternatesAvaiable = false;
            }
            catch (MStandardAlternateDataNotFoundException ex)
            {
                CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.Warning, "Unable to locate standard alternate data. No standard alternates will be available", FlightSpec?.UniqueId);
                m_log.Debug("Unable to locate stdalt data", ex);
                m_IsStandardAlternatesAvaiable = false;
            }
            catch (Exception ex)
            {
                CErrorController.CInfoErrorController.Instance.SendMessage(CErrorController.CInfoErrorController.ErrorLevel.Warning, "An unknown error occurred while reading standard alternate data", FlightSpec?.UniqueId);
                m_log.Debug("Unkonwn error while reading stdalt data", ex);
                m_IsStandardAlternatesAvaiable = false;
            }

            return result;
        }

        #endregion
        #region AirportManagerInstance

        /// <summary>
        /// Created lazily on first access. The cached instance keeps the DepartureTime and user
        /// from that first access, even if DepartureTime changes later.
        /// </summary>
        public AirportManager AirportManagerInstance
        {
            get
            {
                if (m_AirportManagerInstance == null)
                {
                    m_AirportManagerInstance = AirportManager.GetInstance( DepartureTime, base.User);
                }

                return m_AirportManagerInstance;
            }
        }

        #endregion AirportManagerInstance

        #region Crew method

        /// <summary>
        /// Looked up again on every call, from the application's per-user crew manager, using the
        /// default crew location of the user's current account.
        /// </summary>
        private IMCrewRepository GetCrewRepository()
        {
            return EApplication.UserInstance(User).CrewManager.GetRepository(MDefaultCrewLocation.CreateDefaultCrewLocation(User.CurrentAccount));
        }

        #endregion

        #region Dispatcher stuff
        /// <summary>
        /// The getter returns the dispatcher's crew member ID, or null when no dispatcher is set.
        /// The setter does nothing when the value equals the current ID.
        /// </summary>
        public string DispatcherName
        {
            get
            {
                if (FlightSpec.Dispatcher != null)
                {
                    return FlightSpec.Dispatcher.CrewMemberID;
                }
                return null;
            }
            set
            {
                if (this.DispatcherName != value)
                {
                    ICrewMember crew = null;
                    try
                    {
                        // Any lookup error counts the same as "not found", so the value then
                        // becomes a custom crew member.
                        crew = GetCrewRepository().GetCrewMember(value);
                    }
                    catch (Exception)
                    {
                        crew = null;
                    }

                    //Update the later used dispatcher file
                    try
                    {
                        // The value is written on every real change, even when no crew member
                        // matches it.
                        System.IO.File.WriteAllText(GetLastDispatcherPath(), value, System.Text.Encoding.UTF8);
                    }
                    //A failure here is not problematic and we just keep moving on
                    catch (Exception e) { m_log.Warning("Failed to save last dispatcher", e); }

                    if (crew != null)
                    {
                        // The as-cast gives null when the repository returns a crew member that is
                        // not an ECrewMember.
                        FlightSpec.Dispatcher = crew as ECrewMember;
                    }
                    else
                    {
                        // An unknown ID is kept as a custom crew member that holds only that ID,
                        // so the getter returns exactly the value that was set.
                        FlightSpec.Dispatcher = new ECustomCrewMember { CrewMemberID = value };
                    }
                }
            }
        }

        private static string GetLastDispatcherPath()
        {
            // The file sits in the user's temp directory, so each user keeps a separate last
            // dispatcher.
            return Path.Combine(EApplication.GenericInstance.ApplicationSettings.GetUserTempDir().Path, "lastdispatcher.txt");
        }

        /// <summary>
        /// Tries sources in a fixed order: the Crew Briefing service, then disp.csv, then the
        /// Windows account. The first non-empty result wins. A failing service call is logged and
        /// the next source is tried; any other exception stops the chain and returns "".
        /// </summary>
        public string LoadDispathcerName()
        {
            try
            {
                // check Crew Briefing service for dispatcher name
                string dispatcherName = null;
                // This inner try only covers the service call. A service failure is logged and the
                // chain moves on to the disp.csv file.
                try
                {
                    dispatcherName = GetDispatcherNameFromCBUser(base.User);
                }
                catch (Exception ex)
                {
                    m_log.Warning("Exception during load of dispatcher", ex);
                }
                if (!string.IsNullOrEmpty(dispatcherName))
                {
                    return dispatcherName;
                }

                // check Dispatcher csv file if Crew Briefing didn't give a name
                dispatcherName = GetDispatcherNameFromDispCsvFile(base.User);
                if (!string.IsNullOrEmpty(dispatcherName))
                {
                    return dispatcherName;
                }

                // use Windows User to identify Dispatcher if it could not identify a name from its other sources
                return getWindowsUserName();
            }
            catch (IOException ex)
            {
                m_log.Warning("IO Exeption when reading disp.csv file", ex);
                return "";
            }
            catch (Exception ex)
            {
                m_log.Warning("Exception during load of dispatcher", ex);
                return "";
            }
        }

        /// <summary>
        /// Returns an empty string when disp.csv is missing from the account's shared data
        /// directory, which sends the caller on to the Windows account name.
        /// </summary>
        private string GetDispatcherNameFromDispCsvFile(IUser user)
        {
            string dispatcherName = string.Empty;
            ASDirectory sharedDataDir = EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(user.CurrentAccount);
            string filename = "disp.csv";
            // The path is built with a backslash separator, not with Path.Combine.
            var _path = new FileInfo(sharedDataDir.Path + "\\" + filename);
            if (!_path.Exists)
            {
                return dispatcherName;
            }

            using (var reader = new StreamReader(_path.FullName))
            {
                // The whole file is read as a single name. Line breaks are not removed, so every
                // line after the skipped first character ends up in the result.
                string myText = reader.ReadToEnd();
                // Skips the first character of the file, then strips every double quote. A file
                // containing "Jane Doe" plus a trailing quote gives Jane Doe; an empty file gives
                // no name, so the caller falls back to the next source.
                string myName = myText.Length > 0 ? myText.Substring(1, myText.Length - 1) : string.Empty;
                // Text that is only whitespace after the first character counts as no name.
                if (!string.IsNullOrWhiteSpace(myName))
                {
                    return myName.Replace("\"", "");
                }
            }
            return dispatcherName;
        }

        /// <summary>
        /// Only the null check uses the user parameter. The service call itself takes the name and
        /// password from base.User.
        /// </summary>
        private string GetDispatcherNameFromCBUser(IUser user)
        {
            if (user == null)
            {
                return string.Empty;
            }

            // Exceptions from the web service are not caught here. LoadDispathcerName catches them
            // and then tries the next source.
            CBUser cbUser = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetCrewBriefingUserService().GetCBUser(base.User.UserName.UserName, base.User.Password);
            // When both name parts are empty, the result is empty. When only one part is set, that
            // part is returned alone. Otherwise both parts are joined with a space.
            if (cbUser == null || (string.IsNullOrEmpty(cbUser.UserFirstName) && string.IsNullOrEmpty(cbUser.UserLastName)))
            {
                return string.Empty;
            }
            else if (string.IsNullOrEmpty(cbUser.UserFirstName))
            {
                return cbUser.UserLastName;
            }
            else if (string.IsNullOrEmpty(cbUser.UserLastName))
            {
                return cbUser.UserFirstName;
            }
            return string.Format("{0} {1}", cbUser.UserFirstName, cbUser.UserLastName);
        }

        private static string getWindowsUserName()
        {
            var windowsUserName = WindowsIdentity.GetCurrent().Name;
            if (windowsUserName.Contains('\\'))
            {
                // Split returns every segment, and [1] is the one after the first backslash, so
                // any further segments are dropped.
                return windowsUserName.Split('\\')[1];
            }
            return windowsUserName;
        }
        #endregion

        #region PIC

        /// <summary>
        /// Returns the first crew member listed as PIC, or null when there is no aircraft
        /// structure, no crew compartment list, or no PIC entry.
        /// </summary>
        public ICrewMember PIC
        {
            get
            {
                ICrewMember pic = null;

                if (aircraftStructure == null || aircraftStructure.CrewCompartmentList == null)
                {
                    return pic;
                }
                var picCrewList = aircraftStructure.CrewCompartmentList.GetCrewByType(CrewType.PIC);
                if (picCrewList != null && picCrewList.Count > 0 && picCrewList[0].CrewMember != null)
                {
                    pic = picCrewList[0].CrewMember;
                }

                return pic;
            }
            set
            {
                // Like the getter, setting PIC with no aircraft structure does nothing.
                if (aircraftStructure == null || aircraftStructure.CrewCompartmentList == null)
                {
                    return;
                }

                //Do the modifications if they are not the same
                if (PIC != value)
                {
                    aircraftStructure.CrewCompartmentList.AddCrewByType( value, CrewType.PIC );
                }
            }
        }

        #endregion PIC

        #region FO

        /// <summary>
        /// Works the same way as PIC, except that the getter also returns null when FlightSpec is
        /// null.
        /// </summary>
        public ICrewMember FO
        {
            get
            {
                if (FlightSpec == null)
                    return null;

                ICrewMember fo = null;

                if (aircraftStructure == null || aircraftStructure.CrewCompartmentList == null)
                {
                    return fo;
                }
                var foCrewList = aircraftStructure.CrewCompartmentList.GetCrewByType(CrewType.FO);
                if (foCrewList != null && foCrewList.Count > 0 && foCrewList[0].CrewMember != null)
                {
                    fo = foCrewList[0].CrewMember;
                }

                return fo;
            }
            set
            {
                if (aircraftStructure == null || aircraftStructure.CrewCompartmentList == null)
                {
                    return;
                }

                //Do the modifications if they are not the same
                if (FO != value)
                {
                    aircraftStructure.CrewCompartmentList.AddCrewByType(value, CrewType.FO);
                }
            }
        }

        #endregion FO

        #region General Properties

        public bool HasInitialCalculationFinished { get; set; }

        /// <summary>
        /// Returns 0 when FlightSpec, the aircraft structure or its crew compartment list is
        /// missing. Otherwise it returns the count reported by the compartment list.
        /// </summary>
        public int TotalNumberOfCrew
        {
            get
            {
                var noOfCrew = 0;

                if (FlightSpec == null || aircraftStructure == null)
                {
                    return noOfCrew;
                }

                if (aircraftStructure.CrewCompartmentList == null)
                {
                    return noOfCrew;
                }

                noOfCrew = aircraftStructure.CrewCompartmentList.NumberOfCrew();

                return noOfCrew;
            }
        }

        /// <summary>
        /// Get/Set the aircraft flight number
        /// </summary>
        public string FLTNumber
        {
            get
            {
                // The getter tolerates a null FlightSpec and returns "" for it. The setter needs a
                // non-null FlightSpec, because it reads FlightSpec.FLTNumber straight away.
                return FlightSpec != null && !String.IsNullOrEmpty(FlightSpec.FLTNumber) ? FlightSpec.FLTNumber : "";
            }
            set
            {
                if (FlightSpec.FLTNumber != value)
                {
                    // Commit is only reached when every step inside has finished without throwing.
                    using (ASPropertyAutoTransaction transaction = ASPropertyAutoTransaction.BeginTransaction(this, "FLTNumber"))
                    {
                        FlightSpec.FLTNumber = value;
                        // The callsign is rebuilt from the new flight number. The planning use
                        // case decides whether an existing callsign may be replaced.
                        bool ShouldRecalculateATCCallsign = FlightPlanningUseCaseHelper.ShouldChangeCallsign(FlightSpec.FlightPlanningUseCase);
                        var atcCallsignSpecificationList = CreateAtcCallSignSpecification();
                        FlightSpec.ATCCallsign = ATCCallsignManager.GetATCCallsign(atcCallsignSpecificationList, ShouldRecalculateATCCallsign);
                        // m_KeepMELAdjusted is cleared on every real flight number change, just as
                        // the Aircraft setter clears it when an aircraft is assigned.
                        m_KeepMELAdjusted = false;
                        UpdateFlightlevel(true);
                        UpdatePax(false);
                        transaction.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// The getter has a side effect. When no callsign is stored, it copies the flight number
        /// into FlightSpec.ATCCallsign. For example, with an empty callsign and FLTNumber "123", it
        /// stores and returns "123".
        /// </summary>
        public string ATCCallsign
        {
            get
            {
                if (FlightSpec == null)
                {
                    return "";
                }
                if (!String.IsNullOrEmpty(FlightSpec.ATCCallsign))
                {
                    return FlightSpec.ATCCallsign;
                }
                if (String.IsNullOrEmpty(FlightSpec.FLTNumber))
                {
                    return "";
                }

                FlightSpec.ATCCallsign = FlightSpec.FLTNumber;

                return FlightSpec.ATCCallsign;
            }
        }

        public string CommercialFlightNumber
        {
            get
            {
                return FlightSpec != null && !String.IsNullOrEmpty(FlightSpec.CommercialFlightNumber) ? FlightSpec.CommercialFlightNumber : "";
            }
            set
            {
                // Like FLTNumber, this needs a non-null FlightSpec. No other values are recomputed
                // when it changes.
                if (FlightSpec.CommercialFlightNumber != value)
                {
                    using (ASPropertyAutoTransaction transaction = ASPropertyAutoTransaction.BeginTransaction(this, "CommercialFlightNumber"))
                    {
                        FlightSpec.CommercialFlightNumber = value;
                        
                        transaction.Commit();
                    }
                }
            }
        }

        public EAircraft Aircraft
        {
            get {
                // Returns null when there is no aircraft state, or when its aircraft is not an
                // EAircraft.
                return FlightSpec.AircraftState == null ? null : FlightSpec.AircraftState.Aircraft as EAircraft;
            }
            set
            {
                // Everything before the Equals check runs on every assignment, even when the same
                // aircraft is set again. This covers keeping the previous state, clearing the
                // initial flight level flag, and resetting fuel policy and taxi.
                using (ASPropertyAutoTransaction transaction = ASPropertyAutoTransaction.BeginTransaction(this, "Aircraft"))
                {
                    if (AircraftState != null)
                    {
                        m_PreviousAircraftState = AircraftState;
                    }
                    HasInitialFlightLevelBeenSet = false;
                    resetFuelPolicy();
                    ResetTaxi();

                    if (!Equals(AircraftState, value))
                    {
                        // On a PDP planning flight with an enroute alternate, changing the
                        // aircraft flags the PDP plan for reset and shows a warning.
                        if (FlightSpec.IsPDPPlanningFlight && FlightSpec.PDPEnrouteAlternateAirport != null)
                        {
                            FlightSpec.NeedPDPPlanningReset = true;
                            SetPDPWarning("Aircraft changed");
                        }

                        ResetRunwayAnalysisValues();
                        // Terrain analysis results belong to the old aircraft, so they are cleared
                        // before the new state is built.
                        FlightSpec.TakeOffMassLimitEnrouteTerrainAnalysis = null;
                        FlightSpec.EnrouteTerrainAnalysisReport = null;
                        if (value != null)
                        {
                            // The callsign is saved here and restored after the state is created,
                            // so that building the new state and running OnAircraftSet cannot
                            // change it.
                            var callsign = FlightSpec.ATCCallsign;
                            m_KeepMELAdjusted = false;
                            // The new aircraft state must exist before OnAircraftSet and
                            // SetETOPSCircles run, because those run for the aircraft that has
                            // just been set.
                            AircraftState = createAircraftState(value);

                            //aircraftState has already been created for given aircraft
                            OnAircraftSet(value);
                            SetETOPSCircles(value);
                            FlightSpec.ATCCallsign = callsign;
                        }
                        else
                        {
                            AircraftState = null;
                        }
                    }
                    // Item 18 fields, flight number, flight level and pax are refreshed on every
                    // assignment, including a null aircraft.
                    RemoveATCItem18Fields();
                    updateFLTNumber();
                    UpdateFlightlevel(true);
                    UpdatePax(false);
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Removes twelve fixed Item 18 fields from ATCOtherInfoItem18 so that values tied to the
        /// previous aircraft do not carry over. Other fields are left in place.
        /// </summary>
        private void RemoveATCItem18Fields()
        {
            ATCOtherInfoItem18.RemoveField(Item18Fields.NORM);
            ATCOtherInfoItem18.RemoveField(Item18Fields.DARKNESS);
            ATCOtherInfoItem18.RemoveField(Item18Fields.RVSM);
            ATCOtherInfoItem18.RemoveField(Item18Fields.FAIR);
            ATCOtherInfoItem18.RemoveField(Item18Fields.ON_DEMAND_FA);
            ATCOtherInfoItem18.RemoveField(Item18Fields.COLE);
            ATCOtherInfoItem18.RemoveField(Item18Fields.DOF);
            ATCOtherInfoItem18.RemoveField(Item18Fields.RIFF);
            ATCOtherInfoItem18.RemoveField(Item18Fields.SIC);
            ATCOtherInfoItem18.RemoveField(Item18Fields.PIC);
            ATCOtherInfoItem18.RemoveField(Item18Fields.OPR);
            ATCOtherInfoItem18.RemoveField(Item18Fields.DLE);
        }

        #endregion

        /// <summary>
        /// Taxi fuel is only recalculated when there is a flight specification with an aircraft and
        /// the flight is not a reclearance flight. In every other case the previous value is left
        /// as it is.
        /// </summary>
        private void UpdateTaxiFuel()
        {
            if (FlightSpec != null && FlightSpec.Aircraft != null && !FlightSpec.IsReclearenceFlight)
                TaxiManager.Recalculate(FlightSpec);
        }

        public bool IsFirstTimeDraftFlightLoaded { get; set; }
    }
}
