/*
 * Part of the flight data controller that holds the departure alternate, destination and alternate
 * airports and their runways, and the ATC route resolution and recent-airport lists that go with
 * them. Each airport or runway setter opens an ASPropertyAutoTransaction named after the property,
 * writes through to the shared FlightSpec, and commits before it leaves. Changing an airport
 * cascades: dependent runways are cleared, alternates are re-evaluated, an initial flight level
 * may be recalculated, SID/STAR availabilities are added, and UpdateAptData recalculates the
 * additional airport information last. Recent airports are kept as newline-separated identifier
 * text in application settings and read back by matching against all known airports.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;

using CErrorController;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Controller.DataController;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using NavLookup;

namespace SelnoTix.Controller.FlightDataController

{

    /// <summary> 
    /// Classname:    CFlightDataController
    /// 
    /// Abstact:      Controlling the instances of chosed parameters of the user, <Operations data controller>
    /// 
    /// Descr.:       The function is to subscirbe to changes, and respond to changes
    ///               in order to keep consistency 
    /// 
    /// </summary>

    public partial class CFlightDataController : CThreadedDataController, IFlightDataController
    {
        /// <summary>
        /// Destination airport, read from FlightSpec as EAirport; the getter yields null when there
        /// is no FlightSpec, or when the stored airport is not an EAirport, because of the as cast.
        /// </summary>
        public EAirport DestinationAirport
        {
            get
            {
                if (FlightSpec == null)
                    return null;
                return FlightSpec.DestinationAirport as EAirport;
            }
            set
            {
                // When SetUserAirportNotValidWarning returns true, all of the work below is
                // skipped, but the transaction is still committed.
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "DestinationAirport"))
                {
                    // Check errors
                    if (!SetUserAirportNotValidWarning(value))
                    {
                        // The runway analysis values and destination runway are cleared before the
                        // new airport is stored, so a runway of the old airport is never left
                        // paired with the new one. Re-assigning the same airport skips this block,
                        // yet still runs everything after it.
                        if (FlightSpec.DestinationAirport != value)
                        {
                            ResetRunwayAnalysisValues();
                            DestinationRunway = null;
                            FlightSpec.DestinationAirport = value as IAirport;
                            UpdateDestinationAirportLocalTime();
                        }
                        if (value != null)
                        {
                            // An alternate more than 100 (in CalcDistanceTo's units) from the new
                            // destination is dropped. For example, an ALT1 at 150 is cleared while
                            // one at 80 is kept. UpdateAlternates then runs on what is left.
                            if (ALT1 != null && value.Position != null && value.Position.CalcDistanceTo(ALT1.Position) > 100)
                                ALT1 = null;
                            if (ALT2 != null && value.Position != null && value.Position.CalcDistanceTo(ALT2.Position) > 100)
                                ALT2 = null;

                            UpdateAlternates();

                            // This runs on every accepted non-null assignment, including
                            // re-setting the current airport, so DESTList can receive the same
                            // airport more than once. The airport is also written to the persisted
                            // recent-destination list.
                            DESTList.Add(value);
                            SaveToResentDestinationAirports(value);

                            // Any previously chosen route belonged to the old airport pair, so the
                            // selection is cleared.
                            SelectedRoute = null;

                            // The level is only recalculated when auto-selection is active, it is
                            // not a reclearance flight, and both airports have positions.
                            if (DepartureAirport != null && DestinationAirport != null && ShouldAutoSelectDestinationFlightlevel())
                            {
                                if (DepartureAirport.Position != null && DestinationAirport.Position != null)
                                {

                                    // The flag is reset and the MEL specification is refreshed
                                    // before the initial level is calculated and stored as
                                    // recommended.
                                    HasInitialFlightLevelBeenSet = false;

                                    UpdateMelSpecification();

                                    var flightLevel = MFlightLevelCalculator.GetInitialFlightlevel(FlightSpec, DepartureAirport, DestinationAirport, false);
                                    FlightSpec.SetFlightLevel(flightLevel, EFlightLevelSource.ReceommendedByFlight);

                                    // When the specification reports a RAD flight level limit
                                    // after the level is set, a warning carrying its description
                                    // is sent, tagged with the flight's UniqueId.
                                    if (FlightSpec.RADFlightLevelLimit != null)
                                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, $"RAD Flightlevel Limit encountered. {FlightSpec.RADFlightLevelLimit.DescriptionWithoutChangeStatement}", FlightSpec?.UniqueId);

                                }
                            }
                        }
                        else
                        {
                            // Clearing the destination also clears both alternates.
                            ALT1 = null;
                            ALT2 = null;
                        }
                        // The ERA airport is cleared on every accepted assignment, whether or not
                        // the destination changed. SID and STAR availabilities are then added for
                        // the resulting destination.
                        FlightSpec.ERAAirport = null;

                        AddStarAvailabilitiesForAirport(DestinationAirport);
                        AddSidAvailabilitiesForAirport(DestinationAirport);

                        UpdateAptData();
                     }
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// First alternate. The setter only does work when the value differs, and it wraps that
        /// work in a second transaction covering ALT1 and FlightlevelAlt1.
        /// </summary>
        public EAirport ALT1
        {
            get
            {
                if (FlightSpec == null)
                    return null;

                return FlightSpec.ALT1 as EAirport;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "DestinationAirport"))
                {
                    if (FlightSpec.ALT1 != value)
                    {
                        using (var transaction2 = ASPropertyAutoTransaction.BeginTransaction(this, "ALT1", "FlightlevelAlt1"))
                        {
                            
                            // Check errors
                            if (!SetUserAirportNotValidWarning(value))
                            {
                                //This must be done, in order to allow alternate 1 to be the same as the destination.
                                //lazy variable below will ensure that we densure if destination is the same as last setting.
                                lastDestinationAirportUsedForAlternate = null;

                                // The chosen alternate route and runway are reset. RouteToALT1 is
                                // set to "Y" or empty by DetectRouteToAlternate, based on user
                                // settings and the aircraft.
                                SelectedRouteToAlternate1 = null;
                                FlightSpec.RouteToALT1 = DetectRouteToAlternate(FlightSpec.Aircraft);
                                ALT1Runway = null;
                                FlightSpec.ALT1 = value as IAirport;

                                // Removing ALT1 also removes ALT2 and both alternate routes,
                                // zeroes the ALT1 level with source None, and resets
                                // m_CompulsaryAltWarningDisplayed.
                                if (FlightSpec.ALT1 == null)
                                {
                                    m_CompulsaryAltWarningDisplayed = false;
                                    FlightSpec.SetFlightLevelAlt1(0, EFlightLevelSource.None);
                                    FlightSpec.ALT1Route = null;
                                    ALT2 = null;
                                    FlightSpec.ALT2Route = null;
                                }
                                else
                                {
                                    UpdateAlternates();

                                    // The level is calculated from destination to ALT1 only with
                                    // auto-selection on and both positions known. In every other
                                    // case it is set to 0 with source None.
                                    if (DestinationAirport != null && AutoSelectFlightLevel && DestinationAirport.Position != null && FlightSpec.ALT1.Position != null)
                                    {
                                        var flightLevel = MFlightLevelCalculator.GetInitialFlightlevel(FlightSpec, DestinationAirport, FlightSpec.ALT1, true);

                                        var altAirportRoute = FlightSpec.ALT1Route;

                                        // A lower level on the existing alternate route takes
                                        // precedence over the calculated one.
                                        if (ShouldUseAltRouteFlightlevelAsInitialFlightlevel(altAirportRoute, flightLevel))
                                            flightLevel = altAirportRoute.FlightLevel;

                                        FlightSpec.SetFlightLevelAlt1(flightLevel, EFlightLevelSource.ReceommendedByFlight);

                                    }
                                    else FlightSpec.SetFlightLevelAlt1(0, EFlightLevelSource.None);
                                }

                                // Both SID and STAR availabilities are added for the new
                                // alternate, including when it is null.
                                AddSidAvailabilitiesForAirport(ALT1);
                                AddStarAvailabilitiesForAirport(ALT1);

                                UpdateAptData();
                            }
                            transaction2.Commit();
                        }
                    }
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Decides whether the alternate route's own level replaces the calculated one. It returns
        /// true only for a non-null route that is not a plain direct route and whose level is below
        /// the calculated one. Example: calculated 250 with a non-direct route at 180 gives true,
        /// so 180 is used. A route at 300, or a direct route that is not an ECompanyFlightRoute,
        /// gives false, and 250 stays.
        /// </summary>
        private bool ShouldUseAltRouteFlightlevelAsInitialFlightlevel(EFlightRoute altRoute, int initialFlightlevel)
        {
            if (altRoute == null)
                return false;

            // A direct route is still eligible when it is a company route.
            if (altRoute.IsDirectRoute && !(altRoute is ECompanyFlightRoute))
                return false;

            if (altRoute.FlightLevel >= initialFlightlevel)
                return false;

            return true;
        }

        /// <summary>
        /// Second alternate; it follows the ALT1 setter, with its own transaction for ALT2 and
        /// FlightlevelAlt2.
        /// </summary>
        public EAirport ALT2
        {
            get
            {
                if (FlightSpec == null)
                    return null;

                return FlightSpec.ALT2 as EAirport;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "DestinationAirport"))
                {
                    if (FlightSpec.ALT2 != value)
                    {
                        using (var transaction2 = ASPropertyAutoTransaction.BeginTransaction(this, "ALT2", "FlightlevelAlt2"))
                        {
                            
                            // Check errors
                            if (!SetUserAirportNotValidWarning(value))
                            {
                                //This must be done, in order to allow alternate 1 to be the same as the destination.
                                //lazy variable below will ensure that we densure if destination is the same as last setting.
                                lastDestinationAirportUsedForAlternate2 = null;

                                SelectedRouteToAlternate2 = null;
                                FlightSpec.RouteToALT2 = DetectRouteToAlternate(FlightSpec.Aircraft);
                                ALT2Runway = null;
                                FlightSpec.ALT2 = value as IAirport;

                                // Removing ALT2 zeroes its level with source None and drops its
                                // route. ALT1 is left alone.
                                if (FlightSpec.ALT2 == null)
                                {
                                        FlightSpec.SetFlightLevelAlt2(0, EFlightLevelSource.None);
                                        FlightSpec.ALT2Route = null;
                                }
                                else
                                {
                                    UpdateAlternates();

                                    EAirport mainDestination = DestinationAirport;

                                    // With UseNONJARCalculation true, the ALT2 level is calculated
                                    // from ALT1 instead of the destination. If ALT1 is null in
                                    // that case, the level falls to 0 with source None.
                                    if (FlightSpec.UseNONJARCalculation == true)
                                        mainDestination = ALT1;

                                    if (mainDestination != null && AutoSelectFlightLevel && mainDestination.Position != null && FlightSpec.ALT2.Position != null)
                                    {
                                        //Default flightlevel get calculated.
                                        var flightLevel = MFlightLevelCalculator.GetInitialFlightlevel(FlightSpec, mainDestination, FlightSpec.ALT2, true);
                                        var altAirportRoute = FlightSpec.ALT2Route;

                                        if (ShouldUseAltRouteFlightlevelAsInitialFlightlevel(altAirportRoute, flightLevel))
                                            flightLevel = altAirportRoute.FlightLevel;

                                        FlightSpec.SetFlightLevelAlt2(flightLevel, EFlightLevelSource.ReceommendedByFlight);
                                    }
                                    else FlightSpec.SetFlightLevelAlt2(0, EFlightLevelSource.None);
                                }

                                // Only STAR availabilities are added for ALT2.
                                AddStarAvailabilitiesForAirport(ALT2);

                                UpdateAptData();
                            }
                            transaction2.Commit();
                        }
                    }
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Departure alternate. Clearing it zeroes its level and drops its route. Setting it
        /// refreshes runway selections and recalculates a level from the departure airport to the
        /// new alternate.
        /// </summary>
        public EAirport DALT
        {
            get
            {
                if (FlightSpec == null)
                    return null;

                return FlightSpec.DALT as EAirport;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "DepartureAirport"))
                {
                    if (FlightSpec.DALT != value)
                    {
                        using (var transaction2 = ASPropertyAutoTransaction.BeginTransaction(this, "DALT", "FlightlevelDAlt"))
                        {
                            
                            // Check errors
                            if (!SetUserAirportNotValidWarning(value))
                            {
                                DALTRunway = null;
                                FlightSpec.DALT = value as IAirport;

                                if (value == null)
                                {
                                        FlightSpec.SetFlightLevelDAlt(0, EFlightLevelSource.None);
                                        FlightSpec.DALTRoute = null;
                                }
                                else
                                {
                                    UpdateRunwaySelections();

                                    // This condition needs a destination and a positioned
                                    // departure airport. The alternate's own position is not
                                    // checked here.
                                    if (DestinationAirport != null && AutoSelectFlightLevel && DepartureAirport != null && DepartureAirport.Position != null)
                                    {
                                        //Default flightlevel get calculated.
                                        var flightLevel = MFlightLevelCalculator.GetInitialFlightlevel(FlightSpec, DepartureAirport, value, false);
                                        FlightSpec.SetFlightLevelDAlt(flightLevel, EFlightLevelSource.ReceommendedByFlight);
                                    }
                                    else FlightSpec.SetFlightLevelDAlt(0, EFlightLevelSource.None);
                                }

                                // STAR availabilities are added for the departure alternate,
                                // followed by the usual recalculation of airport data.
                                AddStarAvailabilitiesForAirport(DALT);

                                UpdateAptData();
                            }
                            transaction2.Commit();

                        }
                    }
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Each runway setter stores the value cast to ERunway, so an IRunway that is not an
        /// ERunway is stored as null. An unchanged value is not written again, but its transaction
        /// still commits.
        /// </summary>
        public IRunway DepartureRunway
        {
            get
            {
                if (FlightSpec == null)
                    return null;

                return FlightSpec.DepartureRunway;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "DepartureRunway"))
                {
                    if (FlightSpec.DepartureRunway != value)
                    {
                        FlightSpec.DepartureRunway = value as ERunway;
                    }
                    transaction.Commit();
                }
            }
        }


        public IRunway DestinationRunway
        {
            get
            {
                if (FlightSpec == null)
                    return null;

                return FlightSpec.DestinationRunway;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "DestinationRunway"))
                {
                    if (FlightSpec.DestinationRunway != value)
                        FlightSpec.DestinationRunway = value as ERunway;
                    transaction.Commit();
                }
            }
        }

        public IRunway ALT1Runway
        {
            get
            {
                if (FlightSpec == null)
                    return null;

                return FlightSpec.ALT1Runway;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "ALT1Runway"))
                {
                    if (FlightSpec.ALT1Runway != value)
                        FlightSpec.ALT1Runway = value as ERunway;
                    transaction.Commit();
                }
             }
        }

        public IRunway ALT2Runway
        {
            get
            {
                if (FlightSpec == null)
                    return null;

                return FlightSpec.ALT2Runway;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "ALT2Runway"))
                {
                    if (FlightSpec.ALT2Runway != value)
                        FlightSpec.ALT2Runway = value as ERunway;
                    transaction.Commit();
                }
            }
        }


        public IRunway DALTRunway
        {
            get
            {
                if (FlightSpec == null)
                    return null;

                return FlightSpec.DALTRunway;
            }
            set
            {
                using (var transaction = ASPropertyAutoTransaction.BeginTransaction(this, "DALTRunway"))
                {
                    if (FlightSpec.DALTRunway != value)
                        FlightSpec.DALTRunway = value as ERunway;
                    transaction.Commit();
                }
            }
        }


        /// <summary>
        /// Returns true whenever the flight specification's state is initialized, whatever was
        /// stored. Otherwise it returns m_autoselectFlightLevel. The setter only stores the flag
        /// and opens no transaction.
        /// </summary>
        public bool AutoSelectFlightLevel
        {
            get
            {
                if (FlightSpec.State.IsInitialized)
                    return true;
                return m_autoselectFlightLevel;
            }
            set
            {
                m_autoselectFlightLevel = value;
            }
        }

        /// <summary>
        /// Auto-selection rule for the destination level: it is the general flag, forced off for
        /// reclearance flights. It is used only by the DestinationAirport setter.
        /// </summary>
        private bool ShouldAutoSelectDestinationFlightlevel()
        {
            bool autoSelectFlightLevel = AutoSelectFlightLevel;

            if (FlightSpec != null && FlightSpec.IsReclearenceFlight)
                autoSelectFlightLevel = false;
            
            return autoSelectFlightLevel;
        }

        #region IFlightDataController

        /// <summary>
        /// Current cruise level, read straight from FlightSpec with no null check.
        /// </summary>
        public int Flightlevel
        {
            get
            {
                return FlightSpec.Flightlevel;
            }
        }

        /// <summary>
        /// Resolves a route's ATC string into a resolved route and FIR list, and stores both on
        /// flightRoute. Missing spec, route, airports, ATC string or nav lookup service gives a
        /// failed result without touching the route.
        /// </summary>
        public IATCRouteResolverResult ResolveRoute(EFlightSpecification flightSpec, EFlightRoute flightRoute, DateTime departureTime, int flightLevel)
        {
            if (flightSpec == null || flightRoute == null || flightRoute.DepartureAirport?.Airport == null || flightRoute.DestinationAirport?.Airport == null)
            {
                return new ATCRouteResolverResult() { ResolveSuccess = false, ResolveError = "Route was not resolved due to missing data" };
            }

            // The nav lookup service is obtained for the departure time, so the resolution uses
            // the navigation data valid at that time.
            var navLookupInstance = NavLookupService.Instance(departureTime);
            var atcRoute = flightRoute.ATCRoute;    // Resolve the route the same way as for PPS8
            if (string.IsNullOrEmpty(atcRoute) || navLookupInstance == null)
            {
                return new ATCRouteResolverResult() { ResolveSuccess = false, ResolveError = "Route was not resolved. ATC route or Nav Lookup Service is missing" };
            }

            // Both SID and STAR are chosen by the closest-to-departure-or-arrival strategy.
            var sidStarInfo = new SidStarInfo() { SidStrategy = SidStarStrategyType.SelectClosestToDepartureOrArrival, StarStrategy = SidStarStrategyType.SelectClosestToDepartureOrArrival };
            var manager = new ATCRouteResolverManager(navLookupInstance);
            IATCRouteResolverResult result = null;
            try
            {
                // The old resolved route is cleared first. If resolving or the FIR lookup throws,
                // the route is left cleared rather than keeping the previous resolution.
                flightRoute.SetResolvedAtcRoute(null, null);
                var resolveResult = manager.ResolveAtcRoute(flightRoute.DepartureAirport.Airport.Identifier, flightRoute.DestinationAirport.Airport.Identifier, atcRoute, flightLevel, sidStarInfo);
                var firs = manager.GetFirListFromResolvedRoute(departureTime, resolveResult);
                flightRoute.SetResolvedAtcRoute(resolveResult.ResolvedRoute, firs);
                return resolveResult;
            }catch(Exception err)
            {
                // Exceptions become a failed result carrying the full exception text, and they are
                // logged at debug level with the ATC string.
                result =  new ATCRouteResolverResult() { ResolveSuccess = false, ResolveError = err.ToString() };
                ASLogManager.Instance.GetLogger(GetType()).Debug($"ATC route {atcRoute} could not be resolved.", err);

            }
            return result;
        }

        /// <summary>
        /// Adds the airport as a temporary item with the second argument false.
        /// </summary>
        public void AddVisualizationAirportItem(IAirportVisualizationItem airport)
        {
            AddTemporaryItem(airport, false);

        }


        #endregion

        /// <summary>
        /// Plain accessors over the backing collections; the setters replace the collection
        /// instance.
        /// </summary>
        public ObservableCollection<EAirport> ADEPList
        {
            get
            {
                return m_ADEPList;
            }
            set
            {
                m_ADEPList = value;
            }
        }

        public ObservableCollection<EAirport> DESTList
        {
            get
            {
                return m_DESTList;
            }
            set
            {
                m_DESTList = value;
            }
        }

        /// <summary>
        /// Merges the airport into the stored recent-departure text and saves the settings
        /// immediately, so the list persists across sessions.
        /// </summary>
        private void SaveToResentDepartureAirports(IAirport airport)
        {
            var oldList = Properties.Settings.Default.ResentDepartureAirports;
            var newList = GetNewResentListFromList(oldList, airport);
            Properties.Settings.Default.ResentDepartureAirports = newList;
            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Same as the departure version, for the recent-destination setting. It is called from the
        /// DestinationAirport setter.
        /// </summary>
        private void SaveToResentDestinationAirports(IAirport airport)
        {
            var oldList = Properties.Settings.Default.ResentDestinationAirports;
            var newList = GetNewResentListFromList(oldList, airport);
            Properties.Settings.Default.ResentDestinationAirports = newList;
            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// Returns every known airport whose Identifier occurs in the stored text. Contains here is
        /// a substring test on the whole string, so the result follows the airport manager's order,
        /// not the stored order.
        /// </summary>
        public List<IAirport> GetResentDepartureAirports()
        {
            var currentResentAirportList = Properties.Settings.Default.ResentDepartureAirports;
            return AirportManagerInstance.GetAllAirports().Where(a => currentResentAirportList.Contains(a.Identifier)).ToList();
        }

        public List<IAirport> GetResentDestinationAirports()
        {
            var currentResentAirportList = Properties.Settings.Default.ResentDestinationAirports;
            return AirportManagerInstance.GetAllAirports().Where(a => currentResentAirportList.Contains(a.Identifier)).ToList();
        }

        /// <summary>
        /// Builds the new stored text. Empty or null old text gives just the identifier with no
        /// line break. Otherwise the old text is copied with a line break, and the identifier is
        /// appended on its own line only if IndexOf does not find it. Example: old "EKCH" plus ESSA
        /// gives "EKCH", newline, "ESSA", newline. Old "EKCH" plus EKCH gives "EKCH" and one
        /// newline, so the text grows by a line break on each repeat.
        /// </summary>
        private string GetNewResentListFromList(string oldList, IAirport airport)
        {
            var newList = new StringBuilder();
            if (string.IsNullOrEmpty(oldList))
                newList.Append(airport.Identifier);
            else
            {
                newList.AppendLine(oldList);
                if (oldList.IndexOf(airport.Identifier) < 0)
                    newList.AppendLine(airport.Identifier);
            }

            return newList.ToString();
        }

        /// <summary>
        /// Recalculates the additional airport information from the current FlightSpec. Each
        /// airport setter calls it last, after the airport, levels and availabilities are updated.
        /// </summary>
        private void UpdateAptData()
        {
            AdditionalAirportInformationManager.Recalculate(FlightSpec);
        }

        /// <summary>
        /// Returns "Y" when user settings exist and request a route to the alternate, or when the
        /// aircraft requires a compulsory alternate route; otherwise it returns an empty string.
        /// Because of operator precedence, the aircraft condition applies even when UserSettings is
        /// null.
        /// </summary>
        private string DetectRouteToAlternate(IEAircraft aircraft)
        {
            var routeToAlternate = string.Empty;

            if (UserSettings != null && (UserSettings.RouteToAlternate) || (aircraft != null && aircraft.UseCompulsaryAlternateRoute == true))
            {
                routeToAlternate = "Y";
            }
            return routeToAlternate;
        }
    }
}
