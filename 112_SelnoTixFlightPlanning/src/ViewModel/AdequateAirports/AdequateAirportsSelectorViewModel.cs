/*
 * Backs a window where the user chooses the adequate airports for the flight held by the flight
 * data controller, and shows weather and NOTAM text for the chosen ones. When the window opens
 * with an empty list, the list is built from the flight specification: user-defined airports win
 * over the available ones, rows are filtered by runway length and ordered by distance, and
 * driftdown airports are flagged. Every row is registered with a WX fetcher and a NOTAM fetcher.
 * Fetcher update events and selection changes regenerate both texts. The apply command writes the
 * selection back to the flight specification. m_AdequateAirportList and m_AdequateAirportKeyList
 * are kept in step, so each airport identifier appears once.
 */
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.FlightPlanning.ViewModel.AirportDataFetcher;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASUnits.Length;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using SelnoTix.Utility.ASGeometry.Coordinates;
using ASInterfaces.UserInterfaces;
using SelnoTix.Controller.FlightDataController;

namespace SelnoTix.FlightPlanning.ViewModel.AdequateAirports
{
    /// <summary>
    /// Almost every member reads m_FlightDataController.FlightSpec afresh, so the list reflects
    /// whatever specification the controller holds when the window opens or a command runs.
    /// </summary>
    public class AdequateAirportsSelectorViewModel : ASViewModelBase
    {
        #region Member variables
        /// <summary>
        /// Taken from the controller once at construction and handed to both fetchers and to the
        /// airport manager.
        /// </summary>
        private IUser m_User;

        /// <summary>
        /// Rows shown in the grid; each row added through AddAdequateAirport has
        /// airportItem_IsSelectedChanged attached.
        /// </summary>
        private ObservableCollection<AdequateAirportDefinition> m_AdequateAirportList;

        //Key = Identifier
        private List<string> m_AdequateAirportKeyList;
        /// <summary>
        /// Read and written through ShowAdequateAirportSelectorWindow, whose setter does the list
        /// and runway setup on open.
        /// </summary>
        private bool m_ShowAdequateAirportSelectorWindow;
        private string m_AirportId;

        /// <summary>
        /// Copied into the fetchers only in InitializeAdequateAirportsSelectorViewModel, so
        /// changing these fields later has no effect on refresh timing.
        /// </summary>
        private int m_WXRefreshIntervalMinutes = 2;
        private int m_NOTAMRefreshIntervalMinutes = 2;

        /// <summary>
        /// Backing stores for the generated texts; both are emptied while a fetcher is busy or when
        /// the flight lacks a departure or destination.
        /// </summary>
        private string m_SelectedAirportsWxText;
        private string m_SelectedAirportsNotamText;

        private CFlightDataController m_FlightDataController;

        /// <summary>
        /// Runway threshold in whole feet used by GetOrderedAirportList;
        /// m_AircraftMinimumRunwayLength keeps the aircraft type's value for display next to it.
        /// </summary>
        private int m_MinimumRunwayLength;
        private int m_AircraftMinimumRunwayLength;

        /// <summary>
        /// Both fetchers are created once and live as long as this view model; airports are added
        /// to them but never removed here.
        /// </summary>
        private AirportWXFetcher m_AirportWXFetcher;
        private AirportNOTAMFetcher m_AirportNOTAMFetcher;

        /// <summary>
        /// Created on first use by AirportManagerInstance and cached afterwards.
        /// </summary>
        private AirportManager m_AirportManagerInstance;
        #endregion

        #region Constructor
        /// <summary>
        /// Fails at once on a null controller, because initialisation and nearly every member
        /// dereference it.
        /// </summary>
        public AdequateAirportsSelectorViewModel(CFlightDataController flightDataController)
        {
            if (flightDataController == null)
            {
                throw new ArgumentNullException();
            }

            m_FlightDataController = flightDataController;
            
            InitializeAdequateAirportsSelectorViewModel();
        }

        /// <summary>
        /// The commands must exist before any list rebuild runs, because
        /// SetSelectedAdequateAirportsFromFlightSpec calls RaiseCanExecuteChanged on
        /// ApplyAdequateAirportsToFlightCommand.
        /// </summary>
        private void InitializeAdequateAirportsSelectorViewModel()
        {
            m_User = m_FlightDataController.User;

            m_AirportWXFetcher = new AirportWXFetcher
            {
                WXRefreshIntervalMinutes = m_WXRefreshIntervalMinutes,
                User = m_User
            };
            m_AirportWXFetcher.WXUpdated += m_AirportWXFetcher_WXUpdated;

            m_AirportNOTAMFetcher = new AirportNOTAMFetcher()
            {
                NOTAMRefreshIntervalMinutes = m_NOTAMRefreshIntervalMinutes,
                User = m_User
            };
            m_AirportNOTAMFetcher.NOTAMUpdated += m_AirportNOTAMFetcher_NOTAMUpdated;

            m_AdequateAirportList = new ObservableCollection<AdequateAirportDefinition>();
            m_AdequateAirportKeyList = new List<string>();
            AddAirportCommand = new RelayCommand(AddAirport, AddAirportCanExecute);
            ApplyAdequateAirportsToFlightCommand = new RelayCommand(ApplyAdequateAirportsToFlight, ApplyAdequateAirportsToFlightCanExecute);
            CloseAdequateAirportSelectorCommand = new RelayCommand(CloseAdequateAirportSelector, CloseAdequateAirportSelectorCanExecute);
            ApplyRunwayLengthFilterCommand = new RelayCommand(ApplyRunwayLengthFilter, ApplyRunwayLengthFilterCanExecute);
        }
        /// <summary>
        /// Fired by the WX fetcher when its data changes; rebuilding the text here fills in what
        /// was left empty while the fetcher was busy.
        /// </summary>
        private void m_AirportWXFetcher_WXUpdated(object sender, EventArgs e)
        {
            GenerateSelectedAirportsWXText();
        }
        /// <summary>
        /// Same role as the WX handler, for NOTAM data.
        /// </summary>
        private void m_AirportNOTAMFetcher_NOTAMUpdated(object sender, EventArgs e)
        {
            GenerateSelectedAirportsNOTAMText();
        }
        #endregion

        #region Properties
        #region public bool IsWXFetcherBusy {get;}
        /// <summary>
        /// Has no change notification of its own; UpdateWXAndNOTAMsForAirports and
        /// GenerateSelectedAirportsWXText raise it so the busy indicator refreshes.
        /// </summary>
        public bool IsWXFetcherBusy
        {
            get { return m_AirportWXFetcher.IsBusy; }
        }
        #endregion

        #region public bool IsNOTAMFetcherBusy {get;}
        public bool IsNOTAMFetcherBusy
        {
            get { return m_AirportNOTAMFetcher.IsBusy; }
        }
        #endregion

        #region public string MinimumRunwayLengthText {get;}
        /// <summary>
        /// Invariant culture keeps the number's format the same whatever the user's regional
        /// settings.
        /// </summary>
        public string MinimumRunwayLengthText
        {
            get { return MinimumRunwayLength.ToString(CultureInfo.InvariantCulture); }
        }
        #endregion

        #region public int MinimumRunwayLength {get; set;}
        /// <summary>
        /// Setting a new threshold does not refilter the list; that happens only through
        /// ApplyRunwayLengthFilterCommand, or when the window opens with an empty list. The text
        /// versions of both texts do apply the current threshold the next time they are generated.
        /// </summary>
        public int MinimumRunwayLength
        {
            get { return m_MinimumRunwayLength; }
            set
            {
                m_MinimumRunwayLength = value;
                RaisePropertyChanged(() => MinimumRunwayLength);
                RaisePropertyChanged(() => MinimumRunwayLengthText);
            }
        }
        #endregion

        #region public int AircraftMinimumRunwayLength
        /// <summary>
        /// Aircraft type's own minimum in feet, refreshed each time the window opens.
        /// </summary>
        public int AircraftMinimumRunwayLength
        {
            get { return m_AircraftMinimumRunwayLength; }
            set
            {
                m_AircraftMinimumRunwayLength = value;
                RaisePropertyChanged(() => AircraftMinimumRunwayLength);
            }
        }
        #endregion

        #region Private ApplyRunwayLengthFilter()
        /// <summary>
        /// Rebuilds the whole list from the flight specification with the current
        /// MinimumRunwayLength. Airports added by hand that are not in the specification are
        /// dropped, and every remaining row is selected again.
        /// </summary>
        private void ApplyRunwayLengthFilter()
        {
            if (m_FlightDataController.FlightSpec == null)
            {
                return;
            }

            SetSelectedAdequateAirportsFromFlightSpec(m_FlightDataController.FlightSpec);
        }
        #endregion

        #region Private bool ApplyRunwayLengthFilterCanExecute()
        /// <summary>
        /// Always enabled; a null flight specification is handled inside ApplyRunwayLengthFilter
        /// instead.
        /// </summary>
        private bool ApplyRunwayLengthFilterCanExecute()
        {
            return true;
        }
        #endregion

        #region public bool ShowAdequateAirportSelectorWindow {get; set;}
        /// <summary>
        /// Opening resets both runway values from the aircraft type and fills the list only if it
        /// is empty, so an earlier selection survives closing and reopening. Closing only stores
        /// the flag and raises notifications.
        /// </summary>
        public bool ShowAdequateAirportSelectorWindow
        {
            get { return m_ShowAdequateAirportSelectorWindow; }
            set
            {
                m_ShowAdequateAirportSelectorWindow = value;
                if (m_ShowAdequateAirportSelectorWindow)
                {
                    if (m_FlightDataController != null && m_FlightDataController.Aircraft != null && m_FlightDataController.Aircraft.Type != null)
                    {
                        // The cast truncates toward zero, so a type minimum of 5280.9 ft becomes
                        // 5280. Any threshold the user typed earlier is overwritten on every open.
                        AircraftMinimumRunwayLength = (int)m_FlightDataController.Aircraft.Type.MinRunwayLength.In(new Feet());
                        MinimumRunwayLength = (int)m_FlightDataController.Aircraft.Type.MinRunwayLength.In(new Feet());
                    }

                    //Only update the airport list if it is empty. We always want to use the flight spec's data
                    //  if we have any data (i.e., it doesn't matter if its user defined (set from our application)
                    //  or route recommended).
                    if (m_AdequateAirportList == null || m_AdequateAirportList.Count == 0)
                    {
                        // A null flight specification is ignored inside the method, leaving the
                        // list empty.
                        SetSelectedAdequateAirportsFromFlightSpec(m_FlightDataController.FlightSpec);
                    }
                }

                RaisePropertyChanged(() => ShowAdequateAirportSelectorWindow);
                // The driftdown column's visibility is re-evaluated here because
                // ShouldShowDriftdownColumn has no notification of its own.
                RaisePropertyChanged(() => ShouldShowDriftdownColumn);
            }
        }
        #endregion

        #region Private void SetSelectedAdequateAirportsFromFlightSpec(EFlightSpecification flightSpec)
        /// <summary>
        /// Clears and rebuilds the rows from the chosen source list. Each row starts selected and
        /// is flagged for driftdown when its identifier is in the specification's driftdown list.
        /// The method then triggers a full WX and NOTAM refresh and regenerates both texts.
        /// </summary>
        private void SetSelectedAdequateAirportsFromFlightSpec(EFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                return;
            }

            // Stays null only on the early return below; both branches that continue assign a
            // non-empty list.
            IEnumerable<IAirport> airportList = null;
            //Prioritize the user selected airports (these would be any flight for which the user has already
            //  selected his adequate airports before).
            if (flightSpec.UserDefinedAdequateAirportList != null
                && flightSpec.UserDefinedAdequateAirportList.Any())
            {
                airportList = flightSpec.UserDefinedAdequateAirportList;
            }
            //If not than use the route recommended airports.
            else if (flightSpec.AvailableAdequateAirportList != null
                && flightSpec.AvailableAdequateAirportList.Any())
            {
                airportList = flightSpec.AvailableAdequateAirportList;
            }
            //If neither is set then there is nothing to do.
            else
            {
                return;
            }

            //Create a dictionary of available airports so that we can speed up processing.
            Dictionary<string, IAirport> driftdownAirportListByIdentifier = new Dictionary<string, IAirport>();
            // Only the keys of this dictionary are read later. Null airports and airports with
            // empty identifiers are skipped, so they can never match a row.
            if (flightSpec.DriftdownAirportList != null
                && flightSpec.DriftdownAirportList.Any())
            {
                foreach (IAirport airport in flightSpec.DriftdownAirportList)
                {
                    if (airport == null)
                    {
                        continue;
                    }

                    var airportIdentifier = airport.Identifier;
                    if (string.IsNullOrEmpty(airportIdentifier))
                    {
                        continue;
                    }

                    // When an identifier appears twice, the later airport overwrites the earlier
                    // one; this does not change the lookup result.
                    if (driftdownAirportListByIdentifier.ContainsKey(airportIdentifier))
                    {
                        driftdownAirportListByIdentifier[airportIdentifier] = airport;
                    }
                    else
                    {
                        driftdownAirportListByIdentifier.Add(airportIdentifier, airport);
                    }
                }
            }

            // Both collections are cleared together so the identifier check in AddAdequateAirport
            // starts fresh.
            AdequateAirportList.Clear();
            m_AdequateAirportKeyList.Clear();
            // When both departure and destination are known, this also drops airports below
            // MinimumRunwayLength, so the rebuilt list can be shorter than the source list.
            foreach (IAirport airport in GetOrderedAirportList(airportList, flightSpec.DepartureAirport, flightSpec.DestinationAirport))
            {
                bool isDriftdownAirport = false;

                if (!string.IsNullOrEmpty(airport.Identifier)
                    && driftdownAirportListByIdentifier.ContainsKey(airport.Identifier))
                {
                    isDriftdownAirport = true;
                }

                // IsSelected is set in the initializer, before AddAdequateAirport attaches the
                // handler, so no per-row fetch is triggered; the UpdateAll calls below cover all
                // rows at once.
                var airportItem = new AdequateAirportDefinition
                {
                    Airport = airport,
                    IsSelected = true,
                    ShouldBeUsedForDriftdown = isDriftdownAirport
                };
                AddAdequateAirport(airportItem);
            }

            // The list may have gone from empty to having selected rows, which changes whether the
            // apply command is enabled.
            ApplyAdequateAirportsToFlightCommand.RaiseCanExecuteChanged();

            // Starting full refreshes first means the text generation below usually sees busy
            // fetchers and leaves the texts empty; the WXUpdated and NOTAMUpdated handlers fill
            // them in afterwards.
            m_AirportWXFetcher.UpdateAll();
            m_AirportNOTAMFetcher.UpdateAll();

            UpdateWXAndNOTAMsForAirports();
        }

        /// <summary>
        /// Returns the input unchanged when departure or destination is missing. Otherwise it keeps
        /// airports whose longest runway is at least MinimumRunwayLength feet. It then sorts them
        /// by twice the distance to departure plus the distance to destination, so closeness to
        /// departure counts double. Example: A is 100 from departure and 400 from destination,
        /// giving 600; B is 300 and 50, giving 650; A sorts first. OrderBy is stable, so ties keep
        /// their input order.
        /// </summary>
        private IEnumerable<IAirport> GetOrderedAirportList(IEnumerable<IAirport> airportList, IAirport departureAirport, IAirport destinationAirport)
        {
            if (departureAirport == null || destinationAirport == null)
            {
                // If we don't have those airports, we should just return the whole list. Otherwise, it wouldn't display any airports when only using this for the main window.
                return airportList;
            }
            // ToList evaluates the query once, so callers enumerating the result do not repeat the
            // distance calculations.
            return airportList.Where(a => ConvertExtensionMethods.LongestRunwayLength(a) >= ASLength.Create(new Feet(), MinimumRunwayLength)).OrderBy(a => a.Position.CalcDistanceTo(departureAirport.Position) * 2 + a.Position.CalcDistanceTo(destinationAirport.Position)).ToList();
        }
        #endregion

        #region public bool AreAllAirportsSelected { get; set; }
        /// <summary>
        /// The getter returns true for an empty list, because All is true when there are no
        /// elements.
        /// </summary>
        public bool AreAllAirportsSelected
        {
            get
            {
                return AdequateAirportList.All(a => a.IsSelected);
            }
            set
            {
                // The flag makes airportItem_IsSelectedChanged return early for each row. The
                // fetch and text work then runs once after the loop, not once per row.
                IsBulkSelectionInProgress = true;

                foreach (var airportItem in AdequateAirportList)
                {
                    airportItem.IsSelected = value;
                }
                // Queues only the rows that are now selected, so clearing all selections adds
                // nothing to the fetchers, though UpdateAll still runs.
                AddAllAirportsToRefreshQueues();

                IsBulkSelectionInProgress = false;

                UpdateWXAndNOTAMsForAirports();

                // Raised after the texts are rebuilt so the header checkbox reflects the final
                // state.
                RaisePropertyChanged(() => AreAllAirportsSelected);
                ApplyAdequateAirportsToFlightCommand.RaiseCanExecuteChanged();
            }
        }
        #endregion

        #region public ObservableCollection<AdequateAirportDefinition> AdequateAirportList {get; set;}
        /// <summary>
        /// Replacing the collection through this setter raises the notification but attaches no
        /// IsSelectedChanged handlers to the new items.
        /// </summary>
        public ObservableCollection<AdequateAirportDefinition> AdequateAirportList
        {
            get { return m_AdequateAirportList; }
            set
            {
                m_AdequateAirportList = value;
                RaisePropertyChanged(() => AdequateAirportList);
            }
        }
        #endregion

        #region public string AirportId {get; set;}
        /// <summary>
        /// AddAirportCanExecute depends on this value, including an airport lookup, so the command
        /// is requeried on every change.
        /// </summary>
        public string AirportId
        {
            get { return m_AirportId; }
            set
            {
                m_AirportId = value;
                RaisePropertyChanged(() => AirportId);
                AddAirportCommand.RaiseCanExecuteChanged();
            }
        }
        #endregion

        #region Private void AddAdequateAirport(AdequateAirportDefinition airportItem)
        /// <summary>
        /// Rows are unique by airport identifier. A duplicate is silently ignored, so neither its
        /// handler nor the fetchers see it. A new row gets the selection handler and is registered
        /// with both fetchers, whether or not it is selected.
        /// </summary>
        private void AddAdequateAirport(AdequateAirportDefinition airportItem)
        {
            // Recreates both collections together so the identifier list never gets out of step
            // with the rows.
            if (AdequateAirportList == null)
            {
                AdequateAirportList = new ObservableCollection<AdequateAirportDefinition>();
                m_AdequateAirportKeyList = new List<string>();
            }

            string boxId = airportItem.Airport.Identifier;
            if (!m_AdequateAirportKeyList.Contains(boxId))
            {
                airportItem.IsSelectedChanged += airportItem_IsSelectedChanged;
                m_AdequateAirportList.Add(airportItem);
                m_AdequateAirportKeyList.Add(boxId);
                m_AirportWXFetcher.AddAirport(airportItem.Airport);
                m_AirportNOTAMFetcher.AddAirport(airportItem.Airport);
            }
        }

        #endregion

        #region Private void UpdateWXAndNOTAMsForAirports()
        /// <summary>
        /// Both texts are cleared first, so with no selected rows they stay empty. The busy
        /// properties are raised last because the generate calls may have started or observed
        /// fetcher work.
        /// </summary>
        private void UpdateWXAndNOTAMsForAirports()
        {
            SelectedAirportsWXText = string.Empty;
            SelectedAirportsNOTAMText = string.Empty;

            if (AdequateAirportList.Any(a => a.IsSelected))
            {
                GenerateSelectedAirportsWXText();
                GenerateSelectedAirportsNOTAMText();
            }

            RaisePropertyChanged(() => IsWXFetcherBusy);
            RaisePropertyChanged(() => IsNOTAMFetcherBusy);
        }
        #endregion

        #region Private void GenerateSelectedAirportsWXText()
        /// <summary>
        /// Raises the busy flag before any early exit so the indicator updates even when no text is
        /// produced. The text is empty if the flight lacks a departure or destination, or while the
        /// fetcher is busy. If the list itself is null, the previous text is left untouched.
        /// </summary>
        private void GenerateSelectedAirportsWXText()
        {
            RaisePropertyChanged(() => IsWXFetcherBusy);

            if (m_AdequateAirportList == null)
            {
                return;
            }

            if (m_FlightDataController.FlightSpec == null)
            {
                SelectedAirportsWXText = string.Empty;
                return;
            }
            if (m_FlightDataController.FlightSpec.DepartureAirport == null || m_FlightDataController.FlightSpec.DestinationAirport == null)
            {
                SelectedAirportsWXText = string.Empty;
                return;
            }

            if (m_AirportWXFetcher.IsBusy)
            {
                SelectedAirportsWXText = string.Empty;
                return;
            }

            IAirport departureAirport = m_FlightDataController.FlightSpec.DepartureAirport;
            IAirport destinationAirport = m_FlightDataController.FlightSpec.DestinationAirport;
            // Selected rows pass through the same runway filter and distance ordering as the list,
            // so a selected airport whose longest runway is now below the threshold is left out of
            // the text.
            SelectedAirportsWXText = m_AirportWXFetcher.GetWXTextForAirportList(GetOrderedAirportList(m_AdequateAirportList.Where(a => a.IsSelected).Select(a => a.Airport), departureAirport, destinationAirport));
        }
        #endregion

        #region Private void GenerateSelectedAirportsNOTAMText()
        /// <summary>
        /// Mirrors GenerateSelectedAirportsWXText for the NOTAM fetcher, with the same early exits
        /// and the same filtering and ordering of selected rows.
        /// </summary>
        private void GenerateSelectedAirportsNOTAMText()
        {
            RaisePropertyChanged(() => IsNOTAMFetcherBusy);

            if (m_AdequateAirportList == null)
            {
                return;
            }

            if (m_FlightDataController.FlightSpec == null)
            {
                SelectedAirportsNOTAMText = string.Empty;
                return;
            }
            if (m_FlightDataController.FlightSpec.DepartureAirport == null || m_FlightDataController.FlightSpec.DestinationAirport == null)
            {
                SelectedAirportsNOTAMText = string.Empty;
                return;
            }

            if (m_AirportNOTAMFetcher.IsBusy)
            {
                SelectedAirportsNOTAMText = string.Empty;
                return;
            }

            IAirport departureAirport = m_FlightDataController.FlightSpec.DepartureAirport;
            IAirport destinationAirport = m_FlightDataController.FlightSpec.DestinationAirport;
            SelectedAirportsNOTAMText = m_AirportNOTAMFetcher.GetNOTAMTextForAirportList(GetOrderedAirportList(m_AdequateAirportList.Where(a => a.IsSelected).Select(a => a.Airport), departureAirport, destinationAirport));
        }
        #endregion
        #region Private void airportItem_IsSelectedChanged(object sender, EventArgs e)
        /// <summary>
        /// Ignored during bulk selection, because the AreAllAirportsSelected setter does the
        /// combined work itself.
        /// </summary>
        private void airportItem_IsSelectedChanged(object sender, EventArgs e)
        {
            if (IsBulkSelectionInProgress)
            {
                return;
            }

            var selectedAirport = sender as AdequateAirportDefinition;
            if (selectedAirport != null)
            {
                // A newly selected airport is registered with both fetchers, and all selected
                // airports are refreshed before the texts are rebuilt. Deselecting needs no fetch:
                // the texts are simply regenerated without that airport.
                if (selectedAirport.IsSelected)
                {
                    m_AirportWXFetcher.AddAirport(selectedAirport.Airport);
                    m_AirportWXFetcher.UpdateAirportsInList(m_AdequateAirportList.Where(a => a.IsSelected).Select(a => a.Airport));

                    m_AirportNOTAMFetcher.AddAirport(selectedAirport.Airport);
                    m_AirportNOTAMFetcher.UpdateAirportsInList(m_AdequateAirportList.Where(a => a.IsSelected).Select(a => a.Airport));

                    UpdateWXAndNOTAMsForAirports();
                }
                else
                {
                    GenerateSelectedAirportsWXText();
                    GenerateSelectedAirportsNOTAMText();
                }
            }

            //The property changed event needs to be raised here to update the UI since the settor is never called.
            RaisePropertyChanged(() => AreAllAirportsSelected);
            
            // Apply is enabled only while at least one row is selected, so each toggle can change
            // it.
            ApplyAdequateAirportsToFlightCommand.RaiseCanExecuteChanged();
        }
        #endregion

        #region Private void AddAllAirportsToRefreshQueues()
        /// <summary>
        /// The Where already limits the loop to selected rows; each is registered with both
        /// fetchers before a full refresh starts. Unselected airports stay in the fetchers.
        /// </summary>
        private void AddAllAirportsToRefreshQueues()
        {
            foreach (AdequateAirportDefinition airportItem in m_AdequateAirportList.Where(a => a.IsSelected))
            {
                if (airportItem != null
                    && airportItem.IsSelected)
                {
                    m_AirportWXFetcher.AddAirport(airportItem.Airport);
                    m_AirportNOTAMFetcher.AddAirport(airportItem.Airport);
                }
            }

            m_AirportWXFetcher.UpdateAll();
            m_AirportNOTAMFetcher.UpdateAll();
        }
        #endregion

        #region public bool IsBulkSelectionInProgress { get; set; }
        /// <summary>
        /// Public, so code outside this class can also suppress per-row handling. It is reset only
        /// by the AreAllAirportsSelected setter.
        /// </summary>
        public bool IsBulkSelectionInProgress { get; set; }
        #endregion

        #region public string SelectedAirportsWXText {get; set;}
        /// <summary>
        /// Bound text built by the WX fetcher from the filtered, ordered selected airports; empty
        /// while data is not ready.
        /// </summary>
        public string SelectedAirportsWXText
        {
            get { return m_SelectedAirportsWxText; }
            set
            {
                m_SelectedAirportsWxText = value;
                RaisePropertyChanged(() => SelectedAirportsWXText);
            }
        }
        #endregion

        #region public string SelectedAirportsNOTAMText {get; set;}
        /// <summary>
        /// NOTAM counterpart of SelectedAirportsWXText, filled by
        /// GenerateSelectedAirportsNOTAMText.
        /// </summary>
        public string SelectedAirportsNOTAMText
        {
            get { return m_SelectedAirportsNotamText; }
            set
            {
                m_SelectedAirportsNotamText = value;
                RaisePropertyChanged(() => SelectedAirportsNOTAMText);
            }
        }
        #endregion
        #endregion

        #region Commands
        #region public RelayCommand AddAirportCommand {get; set;}
        /// <summary>
        /// Adds the airport typed into AirportId; enabled only when that code resolves to a known
        /// airport.
        /// </summary>
        public RelayCommand AddAirportCommand
        {
            get; set;
        }
        
        #region Private AddAirport
        /// <summary>
        /// Rechecks CanExecute, so a direct call with an invalid code does nothing. The airport is
        /// then looked up a second time.
        /// </summary>
        private void AddAirport()
        {
            if (!AddAirportCanExecute())
            {
                return;
            }

            var airport = GetAirportFromStringID(AirportId);
            if (airport != null)
            {

                var airportItem = new AdequateAirportDefinition
                {
                    Airport = airport
                };
                AddAdequateAirport(airportItem);

                // Selecting after AddAdequateAirport has attached the handler fires
                // airportItem_IsSelectedChanged, which fetches WX and NOTAM data for the new
                // airport. If the identifier was already listed, this item was discarded and has
                // no handler, so the existing row's selection is left as it was.
                airportItem.IsSelected = true;

                // Clearing the code also disables the command through the AirportId setter.
                AirportId = string.Empty;

                UpdateWXAndNOTAMsForAirports();
            }
            #endregion
        }
        #endregion

        #region Private bool AddAirportCanExecute()
        /// <summary>
        /// Requires a non-blank code of exactly 3 or 4 characters that resolves through
        /// GetAirportFromStringID. Surrounding spaces count toward the length, so a 3-letter code
        /// with one trailing space is looked up as a 4-character ICAO code.
        /// </summary>
        private bool AddAirportCanExecute()
        {
            if (string.IsNullOrWhiteSpace(AirportId))
            {
                return false;
            }
            if (AirportId.Length != 3 && AirportId.Length != 4)
            {
                return false;
            }
            if (GetAirportFromStringID(AirportId) == null)
            {
                return false;
            }
            return true;
        }
        #endregion
        #region Private IAirport GetAirportFromStringID(string airportID)
        /// <summary>
        /// Code length picks the lookup: 3 characters means IATA, 4 means ICAO, and any other
        /// length returns null.
        /// </summary>
        private IAirport GetAirportFromStringID(string airportID)
        {
            if (string.IsNullOrWhiteSpace(airportID))
            {
                return null;
            }

            if (airportID.Length == 3)
            {
                return AirportManagerInstance.GetAirportByIATA(airportID);
            }
            if (airportID.Length == 4)
            {
                return AirportManagerInstance.GetAirportByICAO(airportID);
            }
            return null;
        }
        #endregion
        #region public RelayCommand ApplyAdequateAirportsToFlightCommand {get; set;}
        /// <summary>
        /// Writes the current selection back to the flight specification.
        /// </summary>
        public RelayCommand ApplyAdequateAirportsToFlightCommand
        {
            get; set;
        }
        #region Private void ApplyAdequateAirportsToFlight()
        /// <summary>
        /// Stores a new list of the selected airports as the user-defined list. On the next
        /// rebuild, SetSelectedAdequateAirportsFromFlightSpec prefers that list over the available
        /// airports.
        /// </summary>
        private void ApplyAdequateAirportsToFlight()
        {
            if (!ApplyAdequateAirportsToFlightCanExecute())
            {
                return;
            }

            List<IAirport> selectedAirports = AdequateAirportList.Where(a => a.IsSelected).Select(airportDefinition => airportDefinition.Airport).ToList();
            m_FlightDataController.FlightSpec.UserDefinedAdequateAirportList = selectedAirports;

            ApplyDriftdownAirportsToFlight();
        }
        #endregion
        
        #region Private void ApplyDriftdownAirportsToFlight()
        /// <summary>
        /// Does nothing without the licence, which leaves the specification's driftdown list
        /// unchanged. Otherwise the driftdown list takes every row flagged
        /// ShouldBeUsedForDriftdown, whether or not the row is selected.
        /// </summary>
        private void ApplyDriftdownAirportsToFlight()
        {
            if (!IsGarnerixDriftdownLicenced())
            {
                return;
            }
            
            List<IAirport> selectedAirports = AdequateAirportList.Where(a => a.ShouldBeUsedForDriftdown).Select(airportDefinition => airportDefinition.Airport).ToList();
            m_FlightDataController.FlightSpec.DriftdownAirportList = selectedAirports;
        }
        #endregion
        #region Private bool ApplyAdequateAirportsToFlightCanExecute()
        /// <summary>
        /// Requires a list, at least one selected row and a flight specification to write into.
        /// </summary>
        private bool ApplyAdequateAirportsToFlightCanExecute()
        {
            if (AdequateAirportList == null)
            {
                return false;
            }

            if (!AdequateAirportList.Any(a => a.IsSelected))
            {
                return false;
            }

            if (m_FlightDataController.FlightSpec == null)
            {
                return false;
            }

            return true;
        }
        #endregion
        #region public RelayCommand CloseAdequateAirportSelectorCommand {get; set;}
        public RelayCommand CloseAdequateAirportSelectorCommand
        {
            get; set;
        }
        #region Private void CloseAdequateAirportSelector()
        /// <summary>
        /// Goes through the property setter, which on false only stores the flag and raises
        /// notifications; the rows and selections are kept for the next open.
        /// </summary>
        private void CloseAdequateAirportSelector()
        {
            ShowAdequateAirportSelectorWindow = false;
        }
        #endregion
        #region private bool CloseAdequateAirportSelectorCanExecute()
        private bool CloseAdequateAirportSelectorCanExecute()
        {
            return true;
        }
        #endregion

        #region public RelayCommand ApplyRunwayLengthFilterCommand {get; set;}
        /// <summary>
        /// Bound to ApplyRunwayLengthFilter, which rebuilds the list with the current
        /// MinimumRunwayLength.
        /// </summary>
        public RelayCommand ApplyRunwayLengthFilterCommand
        {
            get; set;
        }
        #endregion
        #endregion
        #endregion
        #endregion

        #region Properties
        #region public bool ShouldShowDriftdownColumn {get;}
        /// <summary>
        /// Computed on every read, with no notification of its own; the
        /// ShowAdequateAirportSelectorWindow setter raises it.
        /// </summary>
        public bool ShouldShowDriftdownColumn
        {
            get { return IsGarnerixDriftdownLicenced(); }
        }
        #endregion
        #endregion

        #region Private bool IsGarnerixDriftdownLicensed()
        /// <summary>
        /// Returns false when no controller is present; otherwise the controller decides.
        /// </summary>
        private bool IsGarnerixDriftdownLicenced()
        {
            if (m_FlightDataController == null)
            {
                return false;
            }
            return m_FlightDataController.IsGarneRixDriftdownLicenseEnabled();
        }
        #endregion
        #region Private AirportManager AirportManagerInstance {get;}
        /// <summary>
        /// The first access fixes the manager to the flight specification's departure time at that
        /// moment and to the user. Later departure time changes do not replace the cached instance.
        /// </summary>
        private AirportManager AirportManagerInstance
        {
            get
            {
                if (m_AirportManagerInstance == null)
                {
                    m_AirportManagerInstance = AirportManager.GetInstance(m_FlightDataController.FlightSpec.DepartureTime, m_User);
                }

                return m_AirportManagerInstance;
            }
        }
        #endregion
    }
}
