using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.FlightPlanning;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels
{
    public partial class MainICAOLiteViewModel : ASMainViewModelBase, IDisposable
    {
        /// <summary>
        /// Gets the alt 1 airports.
        /// </summary>
        /// <value>
        /// The alt 1 airports.
        /// </value>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyALT1Airports
        {
            // A new Lazy is built on every read, so each change notification hands the binding a
            // fresh wrapper and the list is rebuilt the first time its Value is read.
            get { return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => ALT1Airports); }
        }

        /// <summary>
        /// gets the lazy evaluated alt2 airports
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyALT2Airports
        {
            // Like LazyALT1Airports, every read yields a new Lazy, so ALT2Airports is queried
            // again when the binding reads Value.
            get { return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => ALT2Airports); }
        }

        /// <summary>
        /// DepartureAirports model. This returns a collection of departure alt1Airports from the system matching with
        /// the search criteria. The collection is sorted with respect to identifier's match and if duplicates are
        /// found based on the priority. The revised list of departure alt1Airports are then converted in AirportDisplayItem
        /// and is returned.
        /// </summary>
        /// <value>
        /// This returns list of revised and reodereded alt1Airports that matches the search criteria.
        /// </value>
        public ObservableCollection<NewAirportDisplayItem> DepartureAirports
        {
            get
            {
                // The list is rebuilt from the search on every read and replaces m_adepairports.
                IDictionary<string, IAirport> alt1Airports = GetAirports(DepAirportSearchString, ShouldIncludeVFRAirportsInDepAirportList);
                // OfType keeps only EAirport results, so other IAirport implementations never
                // reach the list.
                IEnumerable<IAirport> orderedAirports = AirportManagerInstance.SortAirports(DepAirportSearchString, alt1Airports.Values.OfType<EAirport>());   
                ASLength minRwyLength = FlightViewModel.GetMinimumRunwayLength(null);
                m_adepairports = ConvertAirportListToAirportDisplayItems(AssociatedUser, orderedAirports, null, null, minRwyLength);
                // The placeholder is appended after the runway-length filter, so it is always the
                // last entry and is present even when no airport matches.
                m_adepairports.Add(new NewAirportDisplayItem() { Airport = m_otherDepAirport });
                return m_adepairports;
            }
        }



        /// <summary>
        /// Destination airports. This method provides the list of destination alt1Airports that are available for travel
        /// based on the user's search criteria. If the departure alt1Airport is set then the resultant destination airport 
        /// list is placed in a frequency dictionary with respect to distance from the departure alt1Airport. If the departure
        /// alt1Airport is not set, the resultant airport list of is placed in a frequency dictionary respect 
        /// to identifier's match. However, if the duplicate alt1Airports are found then before converting them into AirportDisplayItem,
        /// frequency dictionary is utilize to order the duplicate alt1Airports.
        /// </summary>
        /// <value>
        /// The alt1Airports.
        /// </value>
        public ObservableCollection<NewAirportDisplayItem> DestinationAirports
        {
            get
            {
                IDictionary<string, IAirport> alt1airports = GetAirports(DestAirportSearchString, ShouldIncludeVFRAirportsInDestAirportList);
                IEnumerable<IAirport> orderedAirports=AirportManagerInstance.SortAirports(DestAirportSearchString, alt1airports.Values.OfType<EAirport>());
                ASLength minRwyLength = FlightViewModel.GetMinimumRunwayLength(null);
                
                // Once a departure is chosen, each destination shows its distance from the
                // departure airport. Without a departure no distance is shown.
                if ((SelectedDepAirport != null))
                {
                    IAirport refAirport = SelectedDepAirport.Airport;
                    m_destairports = ConvertAirportListToAirportDisplayItems(AssociatedUser, orderedAirports, null, refAirport.Position, minRwyLength);
                } 
                else
                {
                    m_destairports = ConvertAirportListToAirportDisplayItems(AssociatedUser, orderedAirports, null, null, minRwyLength);
                }

                // The destination placeholder is appended after filtering, so the list is never
                // empty.
                m_destairports.Add(new NewAirportDisplayItem() { Airport = m_otherDestAirport });
                return m_destairports;
            }
        }

        /// <summary>
        /// This metod provides the airports for selecting the primary alt1Airport of the flight plan
        /// </summary>
        /// <value>
        /// The alt1Airports.
        /// </value>
        public ObservableCollection<NewAirportDisplayItem> ALT1Airports
        {
            get
            {
                EAirport destAirport = null;
                if (SelectedDestAirport != null)
                {
                    // The selected destination must wrap an EAirport; the cast throws
                    // InvalidCastException otherwise.
                    destAirport = (EAirport)SelectedDestAirport.Airport;
                }
                IDictionary<string, IAirport> altnairports = GetALT1Airports(ALT1AirportSearchString, destAirport, ShouldIncludeVFRAirportsInALT1AirportList);
                // With a null distance, SortRefAirports applies no distance limit.
                ASLength refFlightRouteDist = null;
                IEnumerable<EAirport> orderedAirports = SortRefAirports(ALT1AirportSearchString, altnairports.Values, destAirport, refFlightRouteDist);
                ASLength minRwyLength = FlightViewModel.GetMinimumRunwayLength(null);
                
                if (SelectedDestAirport == null)
                {
                    m_alt1Airports = ConvertAirportListToAirportDisplayItems(AssociatedUser, orderedAirports, null, null, minRwyLength);
                }
                else
                {
                    m_alt1Airports = ConvertAirportListToAirportDisplayItems(AssociatedUser, orderedAirports, null, destAirport?.Position, minRwyLength);
                }

                // Both alternate lists append the same m_otherAltnAirport instance as their
                // placeholder airport.
                m_alt1Airports.Add(new NewAirportDisplayItem() { Airport = m_otherAltnAirport });
                return m_alt1Airports;
            }
        }

        /// <summary>
        /// Provides the airports for alternate 1, leaving out the reference airport when it is set
        /// </summary>
        private IDictionary<string, IAirport> GetALT1Airports(string searchCriteria, EAirport refAirport, bool shouldResultIncludeVFRAirports)
        {
            // With no destination chosen, alternate 1 uses the plain search. Otherwise the
            // destination is removed from the results.
            if (refAirport == null)
            {
                return GetAirports(searchCriteria, shouldResultIncludeVFRAirports);
            }

            return GetAlternateAirports(searchCriteria, refAirport, shouldResultIncludeVFRAirports);
        }

        /// <summary>
        /// Provides the airports for alternate 2, leaving out the reference airport when it is set
        /// </summary>
        private IDictionary<string, IAirport> GetALT2Airports(string searchCriteria, EAirport refAirport, EAirport alt1Airport, bool shouldResultIncludeVFRAirports)
        {
            IDictionary<string, IAirport> resultAirports;
            if (refAirport == null)
            {
                resultAirports = GetAirports(searchCriteria, shouldResultIncludeVFRAirports);
            }
            else
            {
                resultAirports = GetAlternateAirports(searchCriteria, refAirport, shouldResultIncludeVFRAirports);
            }

            if (alt1Airport != null)
            {
                resultAirports.Remove(alt1Airport.Identifier);
            }

            return resultAirports;
        }

        /// <summary>
        /// Determines whether Departure flight is VFR or IFR
        /// </summary>
        /// <param name="searchCriteria">
        /// The search criteria.
        /// </param>
        /// <param name="shouldIncludeVFRAirports">
        /// The flag for VFR or IFR
        /// </param>
        /// <returns>
        /// The resultant of alt1Airports search
        /// </returns>
        private IDictionary<string, IAirport> GetAirports(string searchCriteria, bool shouldIncludeVFRAirports)
        {
            return AirportManagerInstance.GetAirports(searchCriteria, shouldIncludeVFRAirports);
        }

        /// <summary>
        /// Returns the single instance of the AirportManager for the departure date and user
        /// </summary>
        public AirportManager AirportManagerInstance
        {
            get
            {
                // The manager is created on first access from the DepartureDate and User of that
                // moment. Later changes to either do not replace it.
                if (m_AirportManagerInstance == null)
                {
                    //Determine Airport rule and get the Appropriate Airport Manager instance
                    m_AirportManagerInstance = AirportManager.GetInstance(DepartureDate, User);
                }
                return m_AirportManagerInstance;
            }

        }


        /// <summary>
        /// Fillter alternates based upon the selected destination airport
        /// </summary>
        private IDictionary<string, IAirport> GetAlternateAirports(string searchCriteria, EAirport refAirport, bool shouldResultIncludeVFRAirports)
        {
            // Both the search string and the reference airport are required here, even though the
            // no-reference path through GetAirports has no such check.
            if ((searchCriteria == null) || (refAirport == null))
            {
                throw new ArgumentNullException();
            }

            // The reference airport is removed by its identifier key. If the key is absent,
            // nothing is removed.
            IDictionary<string, IAirport> resultAirports = GetAirports(searchCriteria, shouldResultIncludeVFRAirports);

            /* We will remove the refrence airport so we dont have duplicates since they are already 
             * set as the destinatino airport*/
            resultAirports.Remove(refAirport.Identifier);

            return resultAirports;
        }


        /// <summary>
        /// Logged in user, falling back to default user if not logged in.
        /// </summary>
        public IUser User
        {
            // Falls back to the default user instance when no user is associated.
            get { return AssociatedUser ?? ASConfiguration.EApplication.DefaultUserInstance.User; }
        }

        public ObservableCollection<NewAirportDisplayItem> ALT2Airports
        {
            get
            {
                // Both selections must wrap EAirport instances, otherwise these casts throw.
                EAirport refAirport = (SelectedDestAirport != null) ? (EAirport)SelectedDestAirport.Airport : null;
                EAirport alt1Airport = (SelectedALT1Airport != null) ? (EAirport)SelectedALT1Airport.Airport : null;
                IDictionary<string, IAirport> airports = GetALT2Airports(ALT2AirportSearchString, refAirport, alt1Airport,
                    ShouldIncludeVFRAirportsInALT2AirportList);
                ASLength refFlightRouteDist = null;
                IEnumerable<EAirport> orderedAirports = SortRefAirports(ALT2AirportSearchString, airports.Values, refAirport, refFlightRouteDist);
                ASLength minRwyLength = FlightViewModel.GetMinimumRunwayLength(null);

                if (SelectedDestAirport == null)
                {
                    m_alt2airports = ConvertAirportListToAirportDisplayItems(AssociatedUser, orderedAirports, null, null, minRwyLength);
                }
                else
                {
                    m_alt2airports = ConvertAirportListToAirportDisplayItems(AssociatedUser, orderedAirports, null, 
                        refAirport?.Position, minRwyLength);
                }

                m_alt2airports.Add(new NewAirportDisplayItem() { Airport = m_otherAltnAirport });
                return m_alt2airports;
            }
        }
        /// <summary>
        /// sorts alt1Airports based upon the distance from the reference alt1Airport
        /// </summary>
        private IEnumerable<EAirport> SortRefAirports(string searchString, IEnumerable<IAirport> airports,
            IAirport referenceAirport, ASLength maxDistance)
        {
            // A null search string becomes empty so SearchStringMatchWeight always receives a
            // non-null value.
            if (string.IsNullOrEmpty(searchString))
            {
                searchString = "";
            }

            // Ordering is by distance from the reference, then by search-match weight, then by
            // identifier, so airports at equal distance and weight still come out in a stable
            // order.
            if (referenceAirport != null && referenceAirport.Position != null)
            {
                IEnumerable<EAirport> sortedEAirports =
                    airports.OfType<EAirport>()
                        .OrderBy(airport => airport.Position.CalcDistanceTo(referenceAirport.Position, true))
                        .ThenBy(airport => airport.SearchStringMatchWeight(searchString))
                        .ThenBy(airport => airport.Identifier);
                
                if (maxDistance != null && maxDistance.In<NauticalMile>() > 0)
                {
                    IEnumerable<EAirport> airportsWithinMaxDistance = from airport in sortedEAirports
                                                                      where airport.Position.CalcDistanceTo(referenceAirport.Position, true) >= maxDistance.In<NauticalMile>()
                                                                      select airport;
                    airportsWithinMaxDistance = sortedEAirports.Except(airportsWithinMaxDistance);
                }
                return sortedEAirports;
            }
            // Without a usable reference position only the identifier orders the list. The 'as'
            // cast turns any non-EAirport into null, and the OfType in
            // ConvertAirportListToAirportDisplayItems drops those nulls later.
            return airports.OrderBy(airport => airport.Identifier).Select(airport => airport as EAirport);
        }

        /// <summary>
        /// This is a local method that takes airports as a parameter and converts them in an airportDisplayItem. Additionally User might require 
        /// airportDisplayItem in different format.
        /// </summary>
        /// <param name="airports">List of alt1Airports for conversion</param>
        /// <returns>airportDisplatItem</returns>
        private ObservableCollection<NewAirportDisplayItem> ConvertAirportListToAirportDisplayItems(
            IUser user, 
            IEnumerable<IAirport> airports, 
            IEnumerable<IAirport> priorityList,
            ICoordinate referencePoint, 
            ASLength minimumRunwayLength)
        {
            ObservableCollection<NewAirportDisplayItem> allItemsList = new ObservableCollection<NewAirportDisplayItem>();
            var configuration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(user);
            bool showAirportsBelowMinRunwayLength =
                configuration.Features.AirportBelowMinReqRwyLengthVisibleBool;

            // OfType skips any airport that is not an EAirport, including null entries.
            foreach (var airport in airports.OfType<EAirport>())
            {
                // have to reassign because the loop variable and parameters can't be captured by reference in an anonymous method
                var nonReassignAirport = airport;
                NewAirportDisplayItem tempItem = new NewAirportDisplayItem()
                {
                    Airport = airport
                };
                tempItem.SetSelectabilityStatus(minimumRunwayLength);
                // An airport below the minimum runway length is kept only when the user's
                // configuration enables showing such airports. The configuration is read once per
                // call, not once per airport.
                if (tempItem.SelectabilityStatus == AirportSelectabilityStatus.SELECTABLE || showAirportsBelowMinRunwayLength)
                {
                    if (priorityList != null && priorityList.Contains(airport))
                    {
                        tempItem.IsPriority = true;
                    }
                    if (referencePoint != null)
                    {
                        // Distance, longest runway and NOTAM are supplied as delegates, so they
                        // are only computed when the item asks for them. Weather, by contrast, is
                        // fetched for every listed airport while the list is built.
                        tempItem.setDistanceCalculationDelegate(
                            () =>
                                ASLength.Create<NauticalMile>(nonReassignAirport.Position.CalcDistanceTo(
                                    referencePoint, false)));
                    }
                    tempItem.setLongestRunwayLengthDelegate(() => ConvertExtensionMethods.LongestRunwayLength(airport));
                    tempItem.WeatherData = AirportWeatherManagerInstance.GetWXForAirportICAO(airport.Identifier);
                    tempItem.setNotamDelegate(() => AirportWeatherManagerInstance.GetNotamForAirport(user, nonReassignAirport.Identifier));
                    allItemsList.Add(tempItem);
                }
            }
            return allItemsList;
        }

        // ReSharper disable once IdentifierTypo
        /// <summary>
        /// Gets the depart ait port.
        /// </summary>
        /// <value>
        /// The depart ait port.
        /// </value>
        public string DepAirportSearchString
        {
            get { return m_DepAirportSearchString; }
            set
            {
                // Notifications are raised only on a real change. Raising the Lazy list property
                // makes the view fetch a list for the new text.
                if (value != m_DepAirportSearchString)
                {
                    m_DepAirportSearchString = value;
                    RaisePropertyChanged(()=>DepAirportSearchString);
                    RaisePropertyChanged(()=>LazyDepAirports);
                }
            }
        }

        /// <summary>
        /// Destination alt1Airport for display.
        /// </summary>
        /// <value>
        /// <b>string</b>
        /// </value>
        public string DestAirportSearchString
        {
            get { return m_DestAirportSearchString; }
            set
            {
                // Raising LazyDestAirports makes the destination list refresh for the new text.
                if (value != m_DestAirportSearchString)
                {
                    m_DestAirportSearchString = value;
                    RaisePropertyChanged(()=>DestAirportSearchString);
                    RaisePropertyChanged(()=>LazyDestAirports);
                }
            }
        }

        /// <summary>
        /// Alternate alt1Airport 1 for display.
        /// </summary>
        /// <value>
        /// <b>string</b>
        /// </value>
        public string ALT1AirportSearchString
        {
            get { return m_ALT1AirportSearchString; }
            set
            {
                // Raising LazyALT1Airports makes the alternate 1 list refresh for the new text.
                if (value != m_ALT1AirportSearchString)
                {
                    m_ALT1AirportSearchString = value;
                    RaisePropertyChanged(()=>ALT1AirportSearchString);
                    RaisePropertyChanged(()=>LazyALT1Airports);
                }
            }
        }

        /// <summary>
        /// Alternate alt1Airport 2 for display.
        /// </summary>
        /// <value>
        /// <b>string</b>
        /// </value>
        public string ALT2AirportSearchString
        {
            get { return m_ALT2AirportSearchString; }
            set
            {
                // Raising LazyALT2Airports makes the alternate 2 list refresh for the new text.
                if (value != m_ALT2AirportSearchString)
                {
                    m_ALT2AirportSearchString = value;
                    RaisePropertyChanged(()=>ALT2AirportSearchString);
                    RaisePropertyChanged(()=>LazyALT2Airports);
                }
            }
        }
       
        /// <summary>The flag that determines whether user has chosen local flight or not for alternate alt1Airport 1</summary>
        /// /// <value>
        /// <b>true</b> if [should include local airports] [the specified should include local airports]; otherwise, <b>false</b>.
        /// </value>
        public bool ShouldIncludeVFRAirportsInALT1AirportList
        {
            get { return m_ShouldIncludeVFRAirportsInALT1AirportList; }
            set
            {
                    // This setter raises its notifications even when the value is unchanged. It
                    // also re-raises the search string and the Lazy list, so the list is rebuilt
                    // with the new VFR filter.
                    m_ShouldIncludeVFRAirportsInALT1AirportList = value;
                    RaisePropertyChanged(() => ShouldIncludeVFRAirportsInALT1AirportList);
                    RaisePropertyChanged(() => ALT1AirportSearchString);
                    RaisePropertyChanged(() => LazyALT1Airports);
            }
        }

        /// <summary>The flag that determines whether user has chosen local flight or not for alternate alt1Airport 2</summary>
        /// /// <value>
        /// <b>true</b> if [should include local airports] [the specified should include local airports]; otherwise, <b>false</b>.
        /// </value>
        public bool ShouldIncludeVFRAirportsInALT2AirportList
        {
            get { return m_ShouldIncludeVFRAirportsInALT2AirportList; }
            set
            {
                // Raises unconditionally and re-raises the search string and the alternate 2 list
                // so the new filter takes effect.
                m_ShouldIncludeVFRAirportsInALT2AirportList = value;
                RaisePropertyChanged(() => ShouldIncludeVFRAirportsInALT2AirportList);
                RaisePropertyChanged(() => ALT2AirportSearchString);
                RaisePropertyChanged(() => LazyALT2Airports);
            }
        }

        /// <summary>The flag that determines whether user has chosen local flight or not</summary>
        /// /// <value>
        /// <b>true</b> if [should include local airports] [the specified should include local airports]; otherwise, <b>false</b>.
        /// </value>
        public bool ShouldIncludeVFRAirportsInDepAirportList
        {
            get { return m_ShouldIncludeVFRAirportsInDepAirportList; }
            set
            {
                // Re-raising the departure search string and list makes the departure list reflect
                // the new VFR filter.
                m_ShouldIncludeVFRAirportsInDepAirportList = value;
                RaisePropertyChanged(() => ShouldIncludeVFRAirportsInDepAirportList);
                RaisePropertyChanged(() => DepAirportSearchString);
                RaisePropertyChanged(()=>LazyDepAirports);
            }
        }


        /// <summary>The flag that determines whether user has chosen local flight or not</summary>
        /// /// <value>
        /// <b>true</b> if [should include local airports] [the specified should include local airports]; otherwise, <b>false</b>.
        /// </value>
        public bool ShouldIncludeVFRAirportsInDestAirportList
        {
            get { return m_ShouldIncludeVFRAirportsInDestAirportList; }
            set
            {
                // Re-raising the destination search string and list makes the destination list
                // reflect the new VFR filter.
                m_ShouldIncludeVFRAirportsInDestAirportList = value;
                RaisePropertyChanged(() => ShouldIncludeVFRAirportsInDestAirportList);
                RaisePropertyChanged(() => DestAirportSearchString);
                RaisePropertyChanged(()=>LazyDestAirports);
            }
        }

        /// <summary>
        /// Gets or sets the departure alt1Airport.
        /// </summary>
        /// <value>
        /// The selected departure alt1Airport.
        /// </value>
        public NewAirportDisplayItem SelectedDepAirport
        {
            get { return m_SelectedDepAirport; }
            set
            {
                // Clearing the selection also clears the flight spec's departure and the "other
                // airport" item's selected flag, so all three stay in step.
                if (value == null)
                {
                    m_FlightSpec.DepartureAirport = null;
                    m_SelectedDepAirport = null;
                    m_OtherDepAirportItem.IsSelected = false;
                }
                else
                {
                    if (SelectedDepAirport != value && value != null)
                    {
                        m_FlightSpec.DepartureAirport = value.Airport.ToDTOAirport();
                        // The stored selection is a new display item built from the chosen
                        // airport, not the instance passed in by the binding.
                        m_SelectedDepAirport = SingleAirportToDisplayItem(AssociatedUser, value.Airport);

                        // The placeholder entry is recognised by its identifier, compared after
                        // trimming and ignoring case, and opens the prompt for a user-defined
                        // departure airport instead of deselecting the DEP info item.
                        if (value.Airport.Identifier.Trim().Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase))
                        {
                            PromptForUserDefinedAirports("DEP");
                        }
                        else
                        {
                            // Single throws unless exactly one info item's indicator contains
                            // "DEP", so AllOtherInfoItems must hold one such item whenever a real
                            // airport is chosen.
                            AllOtherInfoItems.Single(e => e.ItemIndicator.Contains("DEP")).IsSelected = false;
                        }

                    }
                }
                // These notifications and the preview refresh run on every set, including a null
                // set or a set to the current item.
                RaisePropertyChanged(()=>SelectedDepAirport);
                RaisePropertyChanged(() => IsDepartureSelected);
                m_ATCViewModel.RefreshPreview();
            }
        }        
    }
}
