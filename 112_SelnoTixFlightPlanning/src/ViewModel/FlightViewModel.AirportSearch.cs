/*
 * Backs the airport pickers for departure, destination, the two alternates and the departure
 * alternate. Each picker's search text and its VFR and runway-length toggles raise change
 * notifications for a Lazy list property, and reading that Lazy's value calls a list builder. The
 * builder searches airports by the text, drops airports already chosen in other roles, sorts the
 * hits against the destination and turns them into display items using the standard alternate list
 * and the aircraft's minimum runway length. Selected airports live in FlightDataController, and
 * their setters clear dependent routes and runway analysis before raising grouped notifications.
 */
using System;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Utility.ASUnits.Temperature;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.UIInfrastructure.ViewModels;
using Telerik.Windows.Controls;
using GalaSoft.MvvmLight.Command;
using SelnoTix.FlightPlanning.Properties;
using System.Windows;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Domain.ASRoute;
using Meziantou.Framework.WPF.Collections;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using Telerik.Windows.Data;
using System.ServiceModel;
using DevExpress.Xpf.Docking;
using SelnoTix.UIUtilities.RunwaySelector;
using SelnoTix.Domain.Airport;
using System.Linq.Expressions;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// FlightViewModel has all information and calculations concerning the active flight and aircraft.
    /// UI elements can be bound to the properties in the view model. This enables a very low amount of code behind for the views.
    /// </summary>
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {
        /// <summary>
        /// Raises every property derived from the second alternate, so bound views re-read the
        /// airport, its flight level, selection flag, route selector enablement and both runway
        /// lists together after ALT2 changes.
        /// </summary>
        private void RaiseAllAlternate2PropertyChangedEvents()
        {
            RaisePropertyChanged(() => ALT2);
            RaisePropertyChanged(() => FlightlevelAlt2);
            RaisePropertyChanged(() => IsAlternate2Selected);
            RaisePropertyChanged(() => EnableRouteSelectorRouteToAlternate2);
            RaisePropertyChanged(() => IsALT2RunwaySelectionEnabled);
            RaisePropertyChanged(() => ALT2Runways);
            RaisePropertyChanged(() => LazyALT2Runways);
        }
        /// <summary>
        /// Holds no field of its own: each get builds a new display item from
        /// FlightDataController.DALT with the current user and aircraft, so the controller is where
        /// the departure alternate is stored.
        /// </summary>
        public NewAirportDisplayItem DALT
        {
            get
            {
                return ConvertSingleAirportToAirportDisplayItem(user, FlightDataController.DALT, FlightDataController.Aircraft);
            }
            set
            {
                // The incoming value is compared with a freshly built item from the getter, and
                // the route clearing, runway reset and notifications run only when the two differ.
                if (DALT != value)
                {
                    // Route clearing runs before the controller is updated, so anything it reads
                    // still reflects the previous departure alternate.
                    ClearRoutesConcerningDepartureAlternateAirport();
                    // A null value clears the departure alternate; any other value must wrap an
                    // EAirport or the cast throws.
                    FlightDataController.DALT = value != null ? (EAirport)value.Airport : null;
                    // Runway analysis is reset only after the new airport is stored, so it is
                    // rebuilt against the new selection.
                    ResetRunwayAnalysis();
                    // Notifications come last so bound views read the updated controller state;
                    // the group includes DALT itself, so the setter raises nothing separately.
                    RaiseAllTakeOffAlternatePropertyChangedEvents();
                }
            }
        }

        /// <summary>
        /// Raises every property that depends on the departure alternate, including its flight
        /// level, route selector enablement and both runway lists.
        /// </summary>
        private void RaiseAllTakeOffAlternatePropertyChangedEvents()
        {
            RaisePropertyChanged(() => DALT);
            RaisePropertyChanged(() => FlightlevelDAlt);
            RaisePropertyChanged(() => IsDepartureAlternateSelected);
            RaisePropertyChanged(() => EnableRouteSelectorRouteToDepartureAlternate);
            RaisePropertyChanged(() => IsDALTRunwaySelectionEnabled);
            RaisePropertyChanged(() => DALTRunways);
            RaisePropertyChanged(() => LazyDALTRunways);
        }

        /// <summary>
        /// Search text of the departure picker. The list is re-announced only when the new text has
        /// at least two characters: typing "A" stores the text but leaves the old list bound, and
        /// "AB" triggers a refresh. Clearing the text likewise does not refresh the list.
        /// </summary>
        public string ADEPSearchString
        {
            get
            {
                return m_ADEPSearchString;
            }
            set
            {
                if (value != m_ADEPSearchString)
                {
                    m_ADEPSearchString = value;
                    RaisePropertyChanged(() => ADEPSearchString);
                    if (value.Length > 1) RaisePropertyChanged(() => LazyADEPAirports);
                }
            }
        }

        /// <summary>
        /// Same two-character rule as the departure search, driving the destination list.
        /// </summary>
        public string DESTSearchString
        {
            get
            {
                return m_DESTSearchString;
            }
            set
            {
                if (value != m_DESTSearchString)
                {
                    m_DESTSearchString = value;
                    RaisePropertyChanged(() => DESTSearchString);
                    if (value.Length > 1) RaisePropertyChanged(() => LazyDESTAirports);
                }
            }
        }

        /// <summary>
        /// Same two-character rule, driving the first alternate list through LazyALT1Airports.
        /// </summary>
        public string ALT1SearchString
        {
            get
            {
                return m_ALT1SearchString;
            }
            set
            {
                if (value != m_ALT1SearchString)
                {
                    m_ALT1SearchString = value;
                    RaisePropertyChanged(() => ALT1SearchString);
                    if (value.Length > 1) RaisePropertyChanged(() => LazyALT1Airports);
                }
            }
        }

        /// <summary>
        /// Same two-character rule, driving the second alternate list through LazyALT2Airports.
        /// </summary>
        public string ALT2SearchString
        {
            get
            {
                return m_ALT2SearchString;
            }
            set
            {
                if (value != m_ALT2SearchString)
                {
                    m_ALT2SearchString = value;
                    RaisePropertyChanged(() => ALT2SearchString);
                    if (value.Length > 1) RaisePropertyChanged(() => LazyALT2Airports);
                }
            }
        }

        /// <summary>
        /// Same two-character rule, driving the departure alternate list through LazyDALTAirports.
        /// </summary>
        public string DALTSearchString
        {
            get
            {
                return m_DALTSearchString;
            }
            set
            {
                if (value != m_DALTSearchString)
                {
                    m_DALTSearchString = value;
                    RaisePropertyChanged(() => DALTSearchString);
                    if (value.Length > 1) RaisePropertyChanged(() => LazyDALTAirports);
                }
            }
        }

        /// <summary>
        /// This setting applies to all five lists, so every search string and Lazy list is
        /// re-announced. The notifications are raised directly, which bypasses the two-character
        /// rule of the search setters. There is no equality check, so assigning the current value
        /// still refreshes everything.
        /// </summary>
        public bool ShouldIncludeBelowMinReqRwyLengthAirportsInList
        {
            get
            {
                return m_ShouldIncludeBelowMinReqRwyLengthAirportsInList;
            }
            set
            {
                m_ShouldIncludeBelowMinReqRwyLengthAirportsInList = value;
                RaisePropertyChanged(() => ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                RaisePropertyChanged(() => ADEPSearchString);
                RaisePropertyChanged(() => LazyADEPAirports);
                RaisePropertyChanged(() => DESTSearchString);
                RaisePropertyChanged(() => LazyDESTAirports);
                RaisePropertyChanged(() => ALT1SearchString);
                RaisePropertyChanged(() => LazyALT1Airports);
                RaisePropertyChanged(() => ALT2SearchString);
                RaisePropertyChanged(() => LazyALT2Airports);
                RaisePropertyChanged(() => DALTSearchString);
                RaisePropertyChanged(() => LazyDALTAirports);
            }
        }

        /// <summary>
        /// This VFR toggle affects only the departure list, so only its search string and Lazy list
        /// are re-announced. The four toggles below follow the same pattern for their own lists.
        /// </summary>
        public bool ShouldIncludeVFRAirportsInADEPList
        {
            get
            {
                return m_ShouldIncludeVFRAirportsInADEPList;
            }
            set
            {
                m_ShouldIncludeVFRAirportsInADEPList = value;
                RaisePropertyChanged(() => ShouldIncludeVFRAirportsInADEPList);
                RaisePropertyChanged(() => ADEPSearchString);
                RaisePropertyChanged(() => LazyADEPAirports);
            }
        }

        public bool ShouldIncludeVFRAirportsInDESTList
        {
            get
            {
                return m_ShouldIncludeVFRAirportsInDESTList;
            }
            set
            {
                m_ShouldIncludeVFRAirportsInDESTList = value;
                RaisePropertyChanged(() => ShouldIncludeVFRAirportsInDESTList);
                RaisePropertyChanged(() => DESTSearchString);
                RaisePropertyChanged(() => LazyDESTAirports);
            }
        }

        public bool ShouldIncludeVFRAirportsInALT1List
        {
            get
            {
                return m_ShouldIncludeVFRAirportsInALT1List;
            }
            set
            {
                m_ShouldIncludeVFRAirportsInALT1List = value;
                RaisePropertyChanged(() => ShouldIncludeVFRAirportsInALT1List);
                RaisePropertyChanged(() => ALT1SearchString);
                RaisePropertyChanged(() => LazyALT1Airports);
            }
        }

        public bool ShouldIncludeVFRAirportsInALT2List
        {
            get
            {
                return m_ShouldIncludeVFRAirportsInALT2List;
            }
            set
            {
                m_ShouldIncludeVFRAirportsInALT2List = value;
                RaisePropertyChanged(() => ShouldIncludeVFRAirportsInALT2List);
                RaisePropertyChanged(() => ALT2SearchString);
                RaisePropertyChanged(() => LazyALT2Airports);
            }
        }

        public bool ShouldIncludeVFRAirportsInDALTList
        {
            get
            {
                return m_ShouldIncludeVFRAirportsInDALTList;
            }
            set
            {
                m_ShouldIncludeVFRAirportsInDALTList = value;
                RaisePropertyChanged(() => ShouldIncludeVFRAirportsInDALTList);
                RaisePropertyChanged(() => DALTSearchString);
                RaisePropertyChanged(() => LazyDALTAirports);
            }
        }

        /// <summary>
        /// Derived from DestinationAirport with no backing field, so whoever changes the
        /// destination must also raise this property's notification.
        /// </summary>
        public bool IsDestinationSelected
        {
            get
            {
                return DestinationAirport != null;
            }
        }

        // Indicates if a Departure airport has been selected
        public bool IsDepartureSelected
        {
            get
            {
                return DepartureAirport != null;
            }
        }

        // Indicates if a Alternate2 airport has been selected
        public bool IsAlternate2Selected
        {
            get
            {
                return ALT2 != null;
            }
        }

        // Indicates if a Alternate1 airport has been selected
        public bool IsAlternate1Selected
        {
            get
            {
                return ALT1 != null;
            }
        }

        // Indicates if a Departure Alternate airport has been selected
        public bool IsDepartureAlternateSelected
        {
            // Reads DALT, so each check goes through the controller and the display-item
            // conversion rather than a cached value.
            get
            {
                return DALT != null;
            }
        }

        /// <summary>
        /// Every get returns a new Lazy, so a change notification makes the binding pick up a fresh
        /// wrapper, and the list is rebuilt on that wrapper's first Value read. No list is shared
        /// between wrappers.
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyALT1Airports
        {
            get
            {
                return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() =>
                {
                    return ALT1Airports;
                });
            }
        }

        /// <summary>
        /// Builds the first alternate list. The destination, when one is set, acts as the reference
        /// airport: it is excluded from the search and its position is handed to the converter.
        /// </summary>
        public ObservableCollection<NewAirportDisplayItem> ALT1Airports
        {
            get
            {
                EAirport refAirport = null;
                if (DestinationAirport != null)
                {
                    // The cast requires the destination's Airport to be an EAirport and throws for
                    // any other IAirport type.
                    refAirport = (EAirport)DestinationAirport.Airport;
                }

                m_log.Debug("PPS-4252 - Start getting ALT1 airports from AirportController");
                // The start time serves only the debug log of how long the airport search took.
                var startTime = DateTime.UtcNow;
                var upAList = GetALT1Airports(ALT1SearchString, refAirport, ShouldIncludeVFRAirportsInALT1List);

                var time = DateTime.UtcNow.Subtract(startTime);
                m_log.DebugFormat("PPS-4252 - Finished getting ALT1 airports from AirportController in {0} milliseconds", time.TotalMilliseconds);

                // Standard alternates are passed to the converter alongside the search hits, after
                // the selected airports are removed from them below.
                var sAList = FlightDataController.GetStandardAlternateList();


                //remove Destination airport and other alternates if they are seleted from the list.
                var listOfSelectedAirport = new List<NewAirportDisplayItem> { DestinationAirport, ALT2, DALT }.ToList();
                // Unset roles are null, and they are dropped so that filterAirports and the
                // Select(disp => disp.Airport) below never see a null item.
                listOfSelectedAirport = listOfSelectedAirport.Where(disp => disp != null).ToList();

                // upAList is the same dictionary that sortRefAirports reads next, so any removal
                // filterAirports makes on it carries into the sorted hits.
                filterAirports(upAList, listOfSelectedAirport);
                // Except compares the underlying airports, not display items, so the selected
                // display items' airports are taken first.
                sAList = sAList.Except(listOfSelectedAirport.Select(disp => disp.Airport)).ToList();

                //Search as the user types
                ASLength maxDistFromSearchHit = null; //No max since this may not be where the given Airport is
                // Hits are ordered by the search text and the reference airport, with no distance
                // cap because maxDistFromSearchHit is null.
                var filteredStandardAlternateList = sortRefAirports(ALT1SearchString, upAList.Values, refAirport, maxDistFromSearchHit);

                // With no aircraft, Aircraft?.Type passes null to GetMinimumRunwayLength.
                var minAircraftThresholdLength = GetMinimumRunwayLength(Aircraft?.Type);
                // The two branches differ only in the reference position: null when no destination
                // is set, otherwise the destination's position (refAirport is non-null there).
                if (DestinationAirport == null)
                {
                    var airportListDestinationBased =
                        ConvertAirportListToAirportDisplayItems(user, filteredStandardAlternateList, sAList, null, minAircraftThresholdLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                    // m_alt1Airports is overwritten on every read of this property and then
                    // returned.
                    m_alt1Airports = airportListDestinationBased;
                }
                else
                {
                    var airportListDestinationBased =
                        ConvertAirportListToAirportDisplayItems(user, filteredStandardAlternateList, sAList, refAirport?.Position, minAircraftThresholdLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                    m_alt1Airports = airportListDestinationBased;
                }
                return m_alt1Airports;
            }
        }

        /// <summary>
        /// With no destination, every airport matching the text is returned. With one,
        /// GetAlternateAirports also removes the destination by identifier.
        /// </summary>
        private IDictionary<string, IAirport> GetALT1Airports(string searchCriteria, EAirport refAirport, bool shouldResultIncludeVFRAirports)
        {
            if (refAirport == null)
            {
                return GetAirports(searchCriteria, shouldResultIncludeVFRAirports);
            }
            else
            {
                return GetAlternateAirports(searchCriteria, refAirport, shouldResultIncludeVFRAirports);
            }
        }

        /// <summary>
        /// Routes the second alternate search the same way as the first, choosing between a plain
        /// search and an alternate search on whether refAirport is set.
        /// </summary>
        private IDictionary<string, IAirport> GetALT2Airports(string searchCriteria, EAirport refAirport, EAirport alt1Airport, bool shouldResultIncludeVFRAirports)
        {
            if (refAirport == null)
            {
                return GetAirports(searchCriteria, shouldResultIncludeVFRAirports);
            }
            else
            {
                return GetAlternateAirports(searchCriteria, refAirport, shouldResultIncludeVFRAirports);
            }
        }

        /// <summary>
        /// Same routing for the departure alternate, with the reference airport chosen by the
        /// caller.
        /// </summary>
        private IDictionary<string, IAirport> GetDALTAirport(string searchCriteria, EAirport refAirport, bool shouldResultIncludeVFRAirports)
        {
            if (refAirport == null)
            {
                return GetAirports(searchCriteria, shouldResultIncludeVFRAirports);
            }
            else
            {
                return GetAlternateAirports(searchCriteria, refAirport, shouldResultIncludeVFRAirports);
            }
        }

        /// <summary>
        /// Runs the ordinary search and removes the reference airport by its identifier key. For
        /// example, hits keyed ABCD and WXYZ with reference ABCD return only WXYZ. If the reference
        /// is not among the hits, Remove just returns false and the hits come back unchanged.
        /// </summary>
        private IDictionary<string, IAirport> GetAlternateAirports(string searchCriteria, EAirport refAirport, bool shouldResultIncludeVFRAirports)
        {
            // Both arguments are required, and the exception carries no parameter name. The three
            // callers above already check refAirport, so from them only a null search string
            // reaches this throw.
            if (searchCriteria == null || refAirport == null)
            {
                throw new ArgumentNullException();
            }
            var results = GetAirports(searchCriteria, shouldResultIncludeVFRAirports);

            results.Remove(refAirport.Identifier);

            return results;
        }

        /// <summary>
        /// Like LazyALT1Airports, each get wraps a new deferred call, here to ALT2Airports.
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyALT2Airports
        {
            get
            {
                return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() =>
                {
                    return ALT2Airports;
                });
            }
        }

        /// <summary>
        /// Built like the first alternate list, but only the destination and the first alternate
        /// are excluded; the departure alternate stays selectable here.
        /// </summary>
        public ObservableCollection<NewAirportDisplayItem> ALT2Airports
        {
            get
            {
                EAirport refAirport = null;
                EAirport alt1Airport = null;
                if (DestinationAirport != null)
                {
                    refAirport = (EAirport)DestinationAirport.Airport;
                }

                if (ALT1 != null)
                {
                    alt1Airport = (EAirport)ALT1.Airport;
                }

                m_log.Debug("PPS-4252 - Start getting ALT2 airports from AirportController");
                var startTime = DateTime.UtcNow;
                var upAList = GetALT2Airports(ALT2SearchString, refAirport, alt1Airport, ShouldIncludeVFRAirportsInALT2List);

                var time = DateTime.UtcNow.Subtract(startTime);
                m_log.DebugFormat("PPS-4252 - Finished getting ALT2 airports from AirportController in {0} milliseconds", time.TotalMilliseconds);
                //remove Destination airport and other alternates if they are seleted from the list.
                var listOfSelectedAirport = new List<NewAirportDisplayItem>() { DestinationAirport, ALT1 }.ToList();

                // Null roles are removed before filtering so that the later Select over Airport
                // never dereferences null.
                listOfSelectedAirport = listOfSelectedAirport.Where(disp => disp != null).ToList();

                filterAirports(upAList, listOfSelectedAirport);
                listOfSelectedAirport = listOfSelectedAirport.Where(disp => disp != null).ToList();

                // The standard alternate list is fetched after filtering and then stripped of the
                // destination and first alternate airports.
                var sAList = FlightDataController.GetStandardAlternateList();

                sAList = sAList.Except(listOfSelectedAirport.Select(disp => disp.Airport)).ToList();

                //Search as the user types
                ASLength maxDistFromSearchHit = null; //No max since this may not be where the given Airport is
                // Sorted against the destination as reference with no distance cap, the same as
                // the first alternate list.
                var filteredStandardAlternateList = sortRefAirports(ALT2SearchString, upAList.Values, refAirport, maxDistFromSearchHit);

                var minAircraftThresholdLength = GetMinimumRunwayLength(Aircraft?.Type);

                // As with the first alternate list, the position passed to the converter is null
                // without a destination and the destination's position otherwise.
                if (DestinationAirport == null)
                {
                    var airportListDestinationBased =
                        ConvertAirportListToAirportDisplayItems(user, filteredStandardAlternateList, sAList, null, minAircraftThresholdLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                    m_alt2airports = airportListDestinationBased;
                }
                else
                {
                    var airportListDestinationBased =
                        ConvertAirportListToAirportDisplayItems(user, filteredStandardAlternateList, sAList, refAirport?.Position, minAircraftThresholdLength, ShouldIncludeBelowMinReqRwyLengthAirportsInList);
                    m_alt2airports = airportListDestinationBased;
                }
                // m_alt2airports is replaced on every read and then returned.
                return m_alt2airports;
            }
        }

        /// <summary>
        /// Each get returns a new Lazy whose first Value read builds the list through DALTAirports.
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyDALTAirports
        {
            get
            {
                return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() =>
                {
                    return DALTAirports;
                });
            }
        }
    }
}
