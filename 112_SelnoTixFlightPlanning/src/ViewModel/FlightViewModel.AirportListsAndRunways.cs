/*
 * Builds the airport pick lists for the departure (ADEP), destination (DEST) and DALT selectors,
 * and links the departure and destination runway selections to the flight data controller. Each
 * list getter runs the same pipeline on every read. It fetches candidates by search string and VFR
 * flag, removes airports already chosen for other slots, sorts them, and converts them into
 * display items. Those items carry priority, distance, runway, weather, NOTAM and additional-info
 * data. Each converted list is kept in a field so updateAirportWeatherData can refresh weather on
 * all stored lists later. Runway search-string setters raise change notifications for the lazy
 * runway lists only once at least two characters are typed.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.ComponentModel;
using System;
using System.Linq.Expressions;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Entity;

using ASInterfaces.UserInterfaces;

using System.Collections.Generic;




using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.UIInfrastructure.ViewModels;



using System.Collections;
using SelnoTix.UIUtilities.RunwaySelector;





using System.Windows;
using SelnoTix.Domain.ASRoute;


using Meziantou.Framework.WPF.Collections;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.ASUnits.Length;



using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using Telerik.Windows.Controls;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.Airport.Validation;
using System.Runtime.InteropServices;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {

        #region properties        


        #region DALTAirports
        /// <summary>
        /// Returns the DALTAirport Collection filtered with search string and deparatureAiport.
        /// The returning list and the resources are only executing while getter is called. 
        /// This property should be called after PropertyChanged Event of searchstring
        /// </summary>
        public ObservableCollection<NewAirportDisplayItem> DALTAirports
        {
            // Rebuilds the DALT list on every read. It fetches candidates, drops the departure
            // airport, sorts by distance from departure, then converts to display items with the
            // aircraft's minimum runway length applied.
            get
            {
                // Stays null when no departure is chosen, and sortRefAirports then falls back to
                // plain identifier order.
                EAirport deparatureAiport = null;
                if (DepartureAirport != null)
                {
                    // The departure display item's airport is taken for sorting and distance. An
                    // airport of any other kind than EAirport would fail this cast.
                    deparatureAiport = (EAirport)DepartureAirport.Airport;
                }

                //don't request full airport set -> reduce load of navdata controller
                m_log.Debug("PPS-4252 - Start getting ALT2 airports from AirportController");
                // Times the fetch so the debug log records how long the candidate lookup took, in
                // milliseconds.
                var startTime = DateTime.UtcNow;
                IDictionary<string, IAirport> filteredAirports = GetDALTAirport(DALTSearchString, deparatureAiport, ShouldIncludeVFRAirportsInDALTList);
                var timePassed = DateTime.UtcNow.Subtract(startTime);
                m_log.DebugFormat("PPS-4252 - Finished getting ALT2 airports from AirportController in {0} milliseconds", timePassed.TotalMilliseconds);

                // Only the departure slot is excluded here. Null entries are removed so
                // filterAirports never reads the Airport of an unset slot.
                List<NewAirportDisplayItem> airportsToFilterOut = new List<NewAirportDisplayItem>() { DepartureAirport };
                airportsToFilterOut = airportsToFilterOut.Where(disp => disp != null).ToList();

                filterAirports(filteredAirports, airportsToFilterOut);

                // No maximum distance is passed, so every filtered airport is kept, just ordered
                // nearest-first from the departure airport.
                IEnumerable<EAirport> sortedAirports = sortRefAirports(DALTSearchString, filteredAirports.Values, deparatureAiport, null);

                // An aircraft without a type yields zero, so no airport fails the runway-length
                // check.
                ASLength minRequiredRunwayLength = GetMinimumRunwayLength(Aircraft?.Type);

                // A distance reference, and with it a distance delegate on each item, is only
                // given once a destination is selected. Otherwise the items carry no distance.
                if (DestinationAirport != null) //destination airport is selected
                {
                    m_daltairports = ConvertAirportListToAirportDisplayItems(user, sortedAirports, null, deparatureAiport?.Position, minRequiredRunwayLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                }
                else
                {
                    m_daltairports = ConvertAirportListToAirportDisplayItems(user, sortedAirports, null, null, minRequiredRunwayLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                }
                // Stored so updateAirportWeatherData can later refresh weather on these same
                // items.
                return m_daltairports;
            }
        }
        #endregion

        /// <summary>
        /// Each read creates a new Lazy, so the costly ADEPAirports getter only runs when the
        /// binding reads Value. It runs again for every new Lazy instance.
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyADEPAirports
        {
            get { return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => ADEPAirports); }
        }

        #region ADEPAirports
        /// <summary>
        /// Returns the ADEPAirport Collection filtered with search string and the other selected airports.
        /// The returning list and the resources are only executing while getter is called. 
        /// This property should be called after PropertyChanged Event of searchstring
        /// </summary>
        public ObservableCollection<NewAirportDisplayItem> ADEPAirports
        {
            // Rebuilds the departure list on every read, excluding any airport already used as
            // destination or as an alternate.
            get
            {
                m_log.Debug("PPS-4252 - Start getting ADEP airports from AirportController");
                var startTime = DateTime.UtcNow;
                IDictionary<string, IAirport> filteredAirports = GetAirports(ADEPSearchString, ShouldIncludeVFRAirportsInADEPList);
                var timePassed = DateTime.UtcNow.Subtract(startTime);
                m_log.DebugFormat("PPS-4252 - Finished getting ADEP airports from AirportController in {0} milliseconds", timePassed.TotalMilliseconds);

                // All four other slots are excluded, so an airport picked anywhere else cannot
                // also be chosen as departure.
                List<NewAirportDisplayItem> airportsToFilterOut = new List<NewAirportDisplayItem>() { ALT1, DestinationAirport, ALT2, DALT };
                airportsToFilterOut = airportsToFilterOut.Where(disp => disp != null).ToList();

                filterAirports(filteredAirports, airportsToFilterOut);

                IEnumerable<IAirport> sortedAirports;

                // Sorting is left to the airport manager. OfType drops any candidate that is not
                // an EAirport.
                sortedAirports = AirportManagerInstance.SortAirports(ADEPSearchString, filteredAirports.Values.OfType<EAirport>());

                // Recently used departure airports become the priority list, so matching items get
                // IsPriority set.
                IEnumerable<IAirport> resentAirports = FlightDataController.GetResentDepartureAirports();

                ASLength minRequiredRunwayLength = GetMinimumRunwayLength(Aircraft?.Type);

                // No reference point is passed, so departure items carry no distance delegate.
                m_adepairports = ConvertAirportListToAirportDisplayItems(user, sortedAirports, resentAirports, null, minRequiredRunwayLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);

                return m_adepairports;
            }
        }

        /// <summary>
        /// Pass-through to the cached airport manager, which decides the search and the VFR
        /// filtering.
        /// </summary>
        private IDictionary<string, IAirport> GetAirports(string searchCriteria, bool shouldIncludeVFRAirports)
        {
            return AirportManagerInstance.GetAirports(searchCriteria, shouldIncludeVFRAirports);
        }

        /// <summary>
        /// Cached manager instance, filled on first access by AirportManagerInstance.
        /// </summary>
        private AirportManager m_AirportManagerInstance = null;
        public AirportManager AirportManagerInstance
        {
            get
            {
                if (m_AirportManagerInstance == null)
                {
                    // Created once with the flight's departure time at first access. Later
                    // departure-time changes do not replace the cached instance.
                    m_AirportManagerInstance = AirportManager.GetInstance(Flight.DepartureTime, user);
                }

                return m_AirportManagerInstance;
            }
        }

        /// <summary>
        /// Returns the AirportWeatherManagerInstance.
        /// </summary>
        public AirportWeatherManager AirportWeatherManagerInstance
        {
            // Obtains the weather manager on first access and reuses it afterwards.
            get
            {
                if (m_AirportWeatherManagerInstance == null)
                {
                    m_AirportWeatherManagerInstance = AirportWeatherManager.GetInstance();
                }
                return m_AirportWeatherManagerInstance;
            }
        }

        #endregion

        #region DESTAirports

        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyDESTAirports
        {
            get { return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => DESTAirports); }
        }
        /// <summary>
        /// Returns the DESTAirport Collection filtered with search string and the alternate airports.
        /// The returning list and the resources are only executing while getter is called. 
        /// This property should be called after PropertyChanged Event of searchstring
        /// </summary>
        public ObservableCollection<NewAirportDisplayItem> DESTAirports
        {
            // Rebuilds the destination list on every read. Sort order and distance reference
            // depend on whether this is a reclearance flight with a chosen decision point.
            get
            {
                m_log.Debug("PPS-4252 - Start getting DEST airports from AirportController");
                var startTime = DateTime.UtcNow;
                IDictionary<string, IAirport> filteredAirports = GetAirports(DESTSearchString, ShouldIncludeVFRAirportsInDESTList);
                var timePassed = DateTime.UtcNow.Subtract(startTime);
                m_log.DebugFormat("PPS-4252 - Finished getting DEST airports from AirportController in {0} milliseconds", timePassed.TotalMilliseconds);

                // The departure airport is not excluded here, only the alternates and DALT.
                List<NewAirportDisplayItem> airportsToFilterOut = new List<NewAirportDisplayItem>() { ALT1, ALT2, DALT };
                airportsToFilterOut = airportsToFilterOut.Where(disp => disp != null).ToList();

                filterAirports(filteredAirports, airportsToFilterOut);

                IEnumerable<IAirport> sortedAirports = null;
                // A reclearance flight with a selected decision point sorts nearest-first from
                // that point's 2D position. Otherwise the airport manager sorts.
                if (Flight.IsReclearenceFlight && Flight.ReclearanceInFlightSelectedDecisionPoint is object)
                {
                    //sort from selected dop coordinates
                    sortedAirports = sortRefAirports(DESTSearchString, filteredAirports.Values.OfType<EAirport>(), Flight.ReclearanceInFlightSelectedDecisionPoint.Position.SpherePos2D);
                }
                else
                {
                    //otherwise sort from departure airport
                    sortedAirports = AirportManagerInstance.SortAirports(DESTSearchString, filteredAirports.Values.OfType<EAirport>());
                }

                // Recent destinations become the priority list.
                var resentAirports = FlightDataController.GetResentDestinationAirports();

                SelnoTix.Utility.ASGeometry.Coordinates.ISphericalCoordinate referenceCoordinate = null;

                // Distance reference uses the same precedence as the sort: decision point first,
                // then the departure airport, else none.
                if (Flight.IsReclearenceFlight && Flight.ReclearanceInFlightSelectedDecisionPoint is object)
                {
                    referenceCoordinate = Flight.ReclearanceInFlightSelectedDecisionPoint.Position.SpherePos2D;
                }
                else if (DepartureAirport != null)
                {
                    referenceCoordinate = DepartureAirport.Airport.Position;
                }

                ASLength minRequiredRunwayLength = GetMinimumRunwayLength(Aircraft?.Type);

                if (referenceCoordinate == null)
                {
                    // Without a reference coordinate the items get no distance delegate.
                    m_destairports = ConvertAirportListToAirportDisplayItems(user, sortedAirports, resentAirports.OfType<EAirport>(), null, minRequiredRunwayLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                }
                else
                {
                    m_destairports = ConvertAirportListToAirportDisplayItems(user, sortedAirports, resentAirports, referenceCoordinate, minRequiredRunwayLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                }



                return m_destairports;
            }
        }



        #endregion


        #region APT

        /// <summary>
        /// The dictionary is keyed by airport identifier. Each excluded item's identifier is
        /// removed in place, and identifiers not present are skipped.
        /// </summary>
        private void filterAirports(IDictionary<string, IAirport> airportDictionary, List<NewAirportDisplayItem> airportsToFilterOut)
        {
            foreach (var airportDisplayItem in airportsToFilterOut)
            {
                if (airportDictionary.ContainsKey(airportDisplayItem.Airport.Identifier))
                {
                    airportDictionary.Remove(airportDisplayItem.Airport.Identifier);
                }
            }
        }


        /// <summary>
        /// Re-reads weather for every display item held in the five stored lists, overwriting each
        /// item's WeatherData by ICAO identifier.
        /// </summary>
        private void updateAirportWeatherData()
        {
            foreach (var airport in m_adepairports
                .Concat(m_destairports)
                .Concat(m_alt1Airports)
                .Concat(m_alt2airports)
                .Concat(m_daltairports))
            {
                airport.WeatherData = AirportWeatherManagerInstance.GetWXForAirportICAO(airport.Airport.Identifier);
            }
        }


        /// <summary>
        /// Converts a reference airport to its position. A null airport gives a null point, which
        /// makes the core overload sort by identifier only.
        /// </summary>
        private IEnumerable<EAirport> sortRefAirports(string searchString, IEnumerable<IAirport> airports,
            IAirport referenceAirport, ASLength maxDistance = null)
        {
            return sortRefAirports(searchString, airports, referenceAirport is object ? referenceAirport.Position : null, maxDistance);
        }

        /// <summary>
        /// Sorts the airport list if a reference point is given: 
        /// first by distance from the reference point, then by search string match weight, 
        /// then by id string.
        /// If the reference point is null the airports are sorted by id string.
        /// </summary>
        /// <param name="searchString"></param>
        /// <param name="airports"></param>
        /// <param name="referencePoint"></param>
        /// <param name="maxDistance"></param>
        /// <returns></returns>
        private IEnumerable<EAirport> sortRefAirports(string searchString, IEnumerable<IAirport> airports,
            SelnoTix.Utility.ASGeometry.Coordinates.ISphericalCoordinate referencePoint, ASLength maxDistance = null)
        {
            // A null search string becomes empty so SearchStringMatchWeight always receives a
            // string.
            if (String.IsNullOrEmpty(searchString))
            {
                searchString = "";
            }

            if (referencePoint is object)
            {
                // Sort keys are distance first, then match weight, then identifier. For example,
                // two airports both 12 NM away are ordered by lower match weight, and ties fall
                // back to identifier.
                var sortedAirports = airports.OfType<EAirport>()
                    .OrderBy(airport => airport.Position.CalcDistanceTo(referencePoint, true))
                    .ThenBy(airport => airport.SearchStringMatchWeight(searchString))
                    .ThenBy(airport => airport.Identifier);

                //return all alternate / dalt closest airports
                if (maxDistance is object && maxDistance.In<NauticalMile>() > 0)
                {
                    // When maxDistance is above zero, airports at or beyond it are removed. With
                    // 50 NM, an airport at 49.9 NM stays and one at 50.0 NM is dropped.
                    var largerSorting = sortedAirports.Where(airport => airport.Position.CalcDistanceTo(referencePoint, true) >= maxDistance.In<NauticalMile>());
                    // Except keeps the nearest-first order of the sorted sequence and yields each
                    // airport once.
                    return sortedAirports.Except(largerSorting);
                }

                return sortedAirports;
            }
            else
            {
                // Without a reference point only the identifier decides the order, and the
                // search-string weight is not used.
                return airports.OrderBy(airport => airport.Identifier).Select(airport => airport as EAirport);
            }
        }

        /// <summary>
        /// Converts an airport into an airport display item.
        /// 
        /// </summary>
        /// <param name="user"></param>
        /// <param name="airport"></param>
        /// <param name="aircraft"></param>
        /// <returns></returns>
        public static NewAirportDisplayItem ConvertSingleAirportToAirportDisplayItem(IUser user, EAirport airport,
             EAircraft aircraft)
        {

            // A null airport yields null instead of an empty conversion.
            if (airport is null)
            {
                return null;
            }

            List<EAirport> airportList = new List<EAirport>() { airport };

            ASLength minRunwayLength = GetMinimumRunwayLength(aircraft?.Type);

            // Below-minimum airports are included, so the single airport always produces exactly
            // one item, which FirstOrDefault returns.
            return ConvertAirportListToAirportDisplayItems(user, airportList, null, null, minRunwayLength, true).FirstOrDefault();
        }


        /// <summary>
        /// Converts an airport list into airport display items in the order of the airports list.
        /// Items contained in the priority list will be marked as priority.
        /// Airports below the minimum runway length are left out unless they should be included.
        /// </summary>
        /// <param name="airports">List for airports</param>
        /// <param name="priorityList">Complete or subset of the airport list</param>
        /// <returns>ObservableCollection for AirportDisplayItems AirportDisplay may be null</returns>
        public static ObservableCollection<NewAirportDisplayItem> ConvertAirportListToAirportDisplayItems(IUser user, IEnumerable<IAirport> airports, IEnumerable<IAirport> priorityList,
            ICoordinate referencePoint, ASLength minRunwayLength, bool shouldIncludeBelowMinReqRwyLengthAirports = false)
        {
            // Keeps the order of the incoming airports. Only items that pass the runway check, or
            // all items when the include flag is set, are added.
            ObservableCollection<NewAirportDisplayItem> airportDisplayItems = new ObservableCollection<NewAirportDisplayItem>();


            // One manager per call, shared by the category and important-info delegates of every
            // item built here.
            IMAdditionalAirportInformationManager additionalAirportInformationManager = MAdditionalAirportInformationManager.CreateManagerInstance(user);


            // Candidates that are not EAirport are skipped silently.
            foreach (EAirport airport in airports.OfType<EAirport>())
            {
                // Local captured by the distance and NOTAM delegates.
                EAirport nonReassignAirport = airport;
                NewAirportDisplayItem displayItem = new NewAirportDisplayItem { Airport = airport };
                // SelectabilityStatus is derived from the minimum runway length. An item that is
                // not OK is dropped unless shouldIncludeBelowMinReqRwyLengthAirports is true.
                displayItem.SetSelectabilityStatus(minRunwayLength);
                if (displayItem.SelectabilityStatus == AirportSelectabilityStatus.OK || shouldIncludeBelowMinReqRwyLengthAirports)
                {
                    // Priority is decided by Contains on the priority list, so the same airport
                    // must appear in both sequences.
                    if (priorityList != null && priorityList.Contains(airport))
                    {
                        displayItem.IsPriority = true;
                    }

                    if (referencePoint is not null)
                    {
                        // Distance is computed only when the item invokes the delegate, and is
                        // reported in nautical miles from the reference point.
                        Func<ASLength> getLongestrunway = () => ASLength.Create<NauticalMile>(nonReassignAirport.Position.CalcDistanceTo(referencePoint, false));
                        displayItem.setDistanceCalculationDelegate(getLongestrunway);
                    }

                    // Longest runway length is also deferred to a delegate rather than computed
                    // while the list is built.
                    Func<ASLength> getNVP = () => ConvertExtensionMethods.LongestRunwayLength(airport);

                    displayItem.setLongestRunwayLengthDelegate(getNVP);

                    // Weather is fetched right away for each item. The NOTAM, category and
                    // important-info values below are deferred to delegates.
                    displayItem.WeatherData = AirportWeatherManager.GetInstance()
                        .GetWXForAirportICAO(airport.Identifier);

                    displayItem.setNotamDelegate(() => AirportWeatherManager.GetInstance()
                        .GetNotamForAirport(user, nonReassignAirport.Identifier));

                    // Reads displayItem.Airport when invoked, so the current airport of the item
                    // is used at that time.
                    displayItem.setAirportCategoryDelegate(() => GetAirportCategoryForAirport((EAirport)displayItem.Airport, additionalAirportInformationManager));

                    displayItem.setImportantInfoDelegate(() => GetImportantInfoForAirport((EAirport)displayItem.Airport, additionalAirportInformationManager));

                    airportDisplayItems.Add(displayItem);


                }
            }

            return airportDisplayItems;
        }

        /// <summary>
        /// Returns empty text for a null airport, for an airport without an additional-info record,
        /// or for a null category.
        /// </summary>
        public static string GetAirportCategoryForAirport(EAirport airport, IMAdditionalAirportInformationManager additionalAirportInformationManager)
        {
            if (airport is null)
            {
                return string.Empty;
            }

            var _additionalAirportInfo = additionalAirportInformationManager.GetAdditionalAirportInfoByAirportICAOCode(airport.Identifier);

            if (_additionalAirportInfo is null)
            {
                return string.Empty;
            }
            return _additionalAirportInfo.AirportCategory ?? string.Empty;
        }

        /// <summary>
        /// Same lookup as the category helper, returning the important-information text or empty in
        /// the same three cases.
        /// </summary>
        public static string GetImportantInfoForAirport(EAirport airport, IMAdditionalAirportInformationManager additionalAirportInformationManager)
        {
            if (airport is null)
            {
                return string.Empty;
            }

            var _additionalAirportInfo = additionalAirportInformationManager.GetAdditionalAirportInfoByAirportICAOCode(airport.Identifier);

            if (_additionalAirportInfo is null)
            {
                return string.Empty;
            }
            return _additionalAirportInfo.ImportantInformation ?? string.Empty;
        }

        /// <summary>
        /// Returns the minimum runway length of the aircraft type, or zero if no type is given.
        /// </summary>
        public static ASLength GetMinimumRunwayLength(IEAircraftType aircraftType)
        {
            // A null aircraft type gives ASLength.Zero, which disables the minimum runway length
            // filter in the list builders.
            if (aircraftType is object)
            {
                return aircraftType.MinRunwayLength;

            }
            return ASLength.Zero;
        }

        #endregion


        #region Runways

        /// <summary>
        /// Each read builds a new display item from the runway stored in FlightDataController,
        /// marked as a non-landing runway.
        /// </summary>
        public RunwayDisplayItem DepartureRunway
        {
            get
            {
                return singleRunwayToDisplayItem(user, FlightDataController.DepartureTime, FlightDataController.DepartureRunway, isLandingAirport: false);
            }
            set
            {
                // Compares against the value rebuilt by the getter, so writing the current runway
                // again does not touch the controller.
                if (DepartureRunway != value)
                {
                    // Null clears the stored departure runway. Otherwise only the underlying
                    // runway of the display item is stored.
                    if (value is null)
                    {
                        FlightDataController.DepartureRunway = null;
                    }
                    else
                    {
                        FlightDataController.DepartureRunway = value.Runway;
                    }

                }
            }
        }



        string m_ADEPRunwaySearchString = "";
        public string ADEPRunwaySearchString
        {
            get
            {
                return m_ADEPRunwaySearchString;
            }
            set
            {
                if (value != m_ADEPRunwaySearchString)
                {
                    m_ADEPRunwaySearchString = value;

                    RaisePropertyChanged<string>(() => this.ADEPRunwaySearchString);
                    // The lazy runway list is only re-announced for two or more characters.
                    // Shorter input updates the search text alone.
                    if (value.Length > 1)
                    {
                        RaisePropertyChanged<Lazy<ObservableCollection<RunwayDisplayItem>>>(() => this.LazyADEPRunways);
                    }
                }
            }
        }

        public Lazy<ObservableCollection<RunwayDisplayItem>> LazyADEPRunways
        {
            get { return new Lazy<ObservableCollection<RunwayDisplayItem>>(() => ADEPRunways); }
        }

        public ObservableCollection<RunwayDisplayItem> ADEPRunways
        {
            get
            {

                // Without a departure airport there are no runways to offer, so an empty
                // collection is returned.
                if (!IsDepartureSelected)
                {
                    return new ObservableCollection<RunwayDisplayItem>();
                }

                ASLength minRunwayLength = GetMinimumRunwayLength(Aircraft?.Type);

                // The manager receives the search string and the aircraft's minimum runway length,
                // which is zero when the type is unknown.
                var runways = AirportManagerInstance.GetRunways(DepartureAirport.Airport, ADEPRunwaySearchString, minRunwayLength);

                return ToRunwayDisplayItems(
                    user: user,
                    departureDateTime: FlightDataController.DepartureTime,
                    runways: runways,
                    isLandingAirport: false);
            }
        }

        /// <summary>
        /// Runway selection is enabled exactly when a departure airport is selected, matching the
        /// empty-list rule in ADEPRunways.
        /// </summary>
        public bool IsADEPRunwaySelectionEnabled
        {
            get
            {
                return IsDepartureSelected;
            }
        }

        public RunwayDisplayItem DestinationRunway
        {
            get
            {
                // Rebuilt on each read from the controller's destination runway, marked as a
                // landing runway.
                return singleRunwayToDisplayItem(user, FlightDataController.DepartureTime, FlightDataController.DestinationRunway, isLandingAirport: true);
            }
            set
            {
                if (DestinationRunway != value)
                {
                    if (value is null)
                    {
                        FlightDataController.DestinationRunway = null;
                    }
                    else
                    {
                        FlightDataController.DestinationRunway = value.Runway;
                    }
                    // After the stored destination runway changes, the Original routes are
                    // updated. This step runs only when the value actually differed.
                    UpdateRoutesFromDestinationRunway(SpecificRouteType.Original);

                }
            }
        }

        /// <summary>
        /// Does nothing when no route view model is attached.
        /// </summary>
        private void UpdateRoutesFromDestinationRunway(SpecificRouteType routeType)
        {
            var routeViewModel = this.RouteViewModel;
            if (routeViewModel is not null)
            {
                routeViewModel.UpdateRoutesFromDestinationRunway(routeType);
            }

        }

        string m_DESTRunwaySearchString = "";
        public string DESTRunwaySearchString
        {
            get
            {
                return m_DESTRunwaySearchString;
            }
            set
            {
                if (value != m_DESTRunwaySearchString)
                {
                    m_DESTRunwaySearchString = value;
                    RaisePropertyChanged<string>(() => this.DESTRunwaySearchString);
                    // Same two-character threshold as the departure runway search before the lazy
                    // destination runway list is re-announced.
                    if (value.Length > 1)
                    {
                        RaisePropertyChanged<Lazy<ObservableCollection<RunwayDisplayItem>>>(() => this.LazyDESTRunways);
                    }


                }
            }
        }

        #endregion

        #endregion
    }
}
