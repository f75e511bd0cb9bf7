using SelnoTix.Domain.Airport;
using SelnoTix.Domain.EtopsAreas;
using SelnoTix.Domain.EtopsAreas.Entity;
using SelnoTix.Domain.EtopsAreas.Mediator;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.FlightPlanning;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Linq.Expressions;
using System.Windows.Input;
using MessageBox = Microsoft.Windows.Controls.MessageBox;
using System.Windows.Data;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASGeometry.Coordinates;
using PelveTec.StringRessources;
using System.Collections.ObjectModel;

namespace SelnoTix.EtopsAreaManager
{
    /// <summary>
    /// Representing the view model of Etops Area Manager. Acting as binding container for between
    /// the corersponding view and its model. The view model will load a list of all areas and forward the information to the view.
    /// </summary>
    public class EtopsAreaViewModel : ASMainViewModelBase
    {
        #region Constructor
        /// <summary>
        /// Instantiates a new  <see cref="EtopsAreaViewModel"/> class and save the reference to the <see cref="IModule"/> object.
        /// </summary>
        /// <param name="module"><see cref="IModule"/> object owning the real instance of the view.</param>
        public EtopsAreaViewModel(IUserDependentModule module) : base(module)
        {
            CreateRibbon();
            m_etopsAreaManager = new MEtopsAreaManager(module.AssociatedUser);
            AirportSearchString = "";
            ReloadAreas();
        }
        #endregion

        #region Commands

        /// <summary>
        /// Bound with area managers add area button command and triggers the add area process 
        /// </summary>
        public ICommand AddAreaCommand
        {
            get
            {
                return new RelayCommand(() =>
                {
                    AddArea();
                });
            }
        }

        /// <summary>
        /// Bound with area managers Del area button command and triggers the delete area process 
        /// </summary>
        public ICommand DeleteAreaCommand
        {
            get
            {
                return new RelayCommand(() => 
                {
                    DeleteArea();
                }, DeleteAreaEnabled);
            }
        }

        /// <summary>
        /// Bound with area managers Save button command and triggers the save area process 
        /// </summary>
        public ICommand SaveAreaCommand
        {
            get
            {
                return new RelayCommand(() =>
                {
                    SaveArea();
                }, SaveAreaEnabled);
            }
        }

        /// <summary>
        /// Bound with area managers add airport button command and triggers the add airport process 
        /// </summary>
        public ICommand AddAirportCommand
        {
            get
            {
                return new RelayCommand(() =>
                {
                    AddAirport();
                }, AddAirportEnabled);
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets collection of Etops areas.
        /// </summary>
        public EtopsAreas Areas
        {
            get
            {
                return m_areas;
            }
        }

        /// <summary>
        /// Gets or sets the currently selected area.
        /// </summary>
        public EtopsArea SelectedArea
        {
            get
            {
                return m_selectedArea;
            }
            set
            {
                // block selection during save process because a local temp area object will be swapped with a 
                // selected area object
                if (value != m_selectedArea && !m_BlockAreaSelection && AllowFocusOtherArea())
                {
                    m_selectedArea = value;
                    RaisePropertyChanged(() => SelectedArea);

                    if (value != null)
                    {
                        if (!value.AirportsLoaded)
                        {
                            // Loading runs in the background. The clone below is taken right away
                            // and may have no airports yet; LoadAirportsCompleted fills them in
                            // later.
                            StartLoadAirports(value);
                        }

                        EditArea = value.Clone();
                    }
                    else
                    {
                        EditArea = null;
                    }
                }
            }
        }

        /// <summary>
        /// Contains copy of the currently selected area with all changes that make up a new area or a changed area.
        /// </summary>
        public EtopsArea EditArea
        {
            get
            {
                return m_editArea;
            }

            set
            {
                if(value != m_editArea)
                {
                    if(m_editArea != null)
                    {
                        // Unhooks the old copy so that edits to a discarded clone no longer
                        // refresh the command states.
                        m_editArea.PropertyChanged -= AreaPropertyChanged;
                    }
                    m_editArea = value;
                    if (value != null)
                    {
                        m_editArea.PropertyChanged += AreaPropertyChanged;
                    }
                    RaisePropertyChanged(() => EditArea);
                    
                    // The commands are rebuilt in each getter and get their CanExecute from the
                    // current state, so raising the command properties makes bindings fetch new
                    // instances with updated enablement.
                    RaiseEditStates();
                }
            }
        }

        /// <summary>
        /// Gets or sets the newly selected airport which should be added to the EditArea when Add Airport command is triggered.
        /// </summary>
        public NewAirportDisplayItem SelectedAirport
        {
            get
            {
                return m_selectedAirport;
            }

            set
            {
                if (value != m_selectedAirport)
                {
                    m_selectedAirport = value;
                    RaisePropertyChanged(() => SelectedAirport);
        
                    RaiseEditStates();
                }
            }
        }

        /// <summary>
        /// Is set to true to focus the TextBox with areas name when adding an area
        /// </summary>
        public bool IsAreaNameFocused
        {
            get
            {
                return m_isAreaNameFocused;
            }

            set
            {
                if (value != m_isAreaNameFocused)
                {
                    m_isAreaNameFocused = value;
                    RaisePropertyChanged(() => IsAreaNameFocused);
                }
            }
        }

        /// <summary>
        /// Show VFR airports in the AirportSelector. false by default.
        /// </summary>
        public bool ShouldIncludeVFRAirportsInAptList
        {
            get
            {
                return m_ShouldIncludeVFRAirportsInAptList;
            }

            set
            {
                if (value != m_ShouldIncludeVFRAirportsInAptList)
                {
                    m_ShouldIncludeVFRAirportsInAptList = value;
                    RaisePropertyChanged(() => ShouldIncludeVFRAirportsInAptList);
                    // AirportSearchString is raised together with LazyAirports so the selector
                    // refreshes its list with the new VFR setting.
                    RaisePropertyChanged(() => AirportSearchString);
                    RaisePropertyChanged(() => LazyAirports);
                }
            }
        }

        /// <summary>
        /// Is set to true to focus the TextBox with airport search string
        /// </summary>
        public bool IsAirportSelectorFocused
        {
            get
            {
                return m_IsAirportSelectorFocused;
            }

            set
            {
                if (value != m_IsAirportSelectorFocused)
                {
                    m_IsAirportSelectorFocused = value;
                    RaisePropertyChanged(() => IsAirportSelectorFocused);
                }
            }
        }


        /// <summary>
        /// The search string that is used to fetch the airports to display in the airport selector.
        /// </summary>
        public string AirportSearchString
        {
            get
            {
                return m_airportSearchString;
            }
            set 
            {
                if (value != m_airportSearchString)
                {
                    m_airportSearchString = value;
                    RaisePropertyChanged(() => AirportSearchString);
                    RaisePropertyChanged(() => LazyAirports);
                }
            }
        }

        // Lazy airports is used to avoid the time spent querying the database for available airports
        // in the airport selector when the end user opens the airport selector.
        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyAirports 
        { 
            get
            {
                // A new Lazy is returned on every read, and raising LazyAirports hands the
                // selector a fresh one. The database query in Airports runs only when the selector
                // reads Value.
                return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() =>
                {
                    return Airports;
                });
            }
        }

        /// <summary>
        /// Gets all the airports matching the current search string.
        /// </summary>
        public ObservableCollection<NewAirportDisplayItem> Airports
        {
            get
            {
                var airports = AirportManagerInstance.GetAirports(AirportSearchString,m_ShouldIncludeVFRAirportsInAptList).Values;
                var sortedAirports = sortAirports(AirportSearchString, airports);
                // The null argument and the two nulls passed below are taken as given; the same
                // conversion is used for every search.
                ASLength minimumRunwayLength = FlightViewModel.GetMinimumRunwayLength(null);
                return FlightViewModel.ConvertAirportListToAirportDisplayItems(AssociatedUser, sortedAirports, null, null, minimumRunwayLength, false);
            }
        }


        /// <summary>
        /// Gets a collection of page groups for the ribbon item that should currently be visualized.
        /// </summary>
        public ObservableCollection<ASRibbonContextPageGroup> RibbonItems
        {
            get
            {
                return m_ribbonPageGroups;
            }
        }

        #endregion

        #region States

        public bool EditEnabled
        {
            get
            {
                return m_editArea != null;
            }
        }

        private EditState State
        {
            get
            {
                if (m_editArea == null)
                {
                    return EditState.Disabled;
                }

                if (!m_editArea.ExistsInDb)
                {
                    return EditState.New;
                }

                return EditState.Edit;
            }
        }

        public string EditText
        {
            get
            {
                switch (State)
                {
                    case EditState.Disabled:
                        return "Area";
                    case EditState.New:
                        return "Add new area";
                    case EditState.Edit:
                        return "Edit area";
                    // Not reachable with the three EditState values.
                    default:
                        return "";
                }
            }
        }

        public bool AddAirportEnabled()
        {
            return EditArea != null // area exists
                && m_selectedAirport != null // selected airport exists
                && !EditArea.Contains(m_selectedAirport.Airport.Identifier); // selected airport not already in area
        }

        public bool SaveAreaEnabled()
        {
            return EditArea != null // area being edited
                && (EditArea.IsChanged // area has been changed and is allowed to save
                && EditArea.NameIsValid // area has a valid name
                && (!EditArea.NameChanged || (EditArea.NameChanged && !AreaNameExists(EditArea.Name)))); // area name is not already in use
        }


        public bool DeleteAreaEnabled()
        {
            return EditArea != null; // area exists
        }

        #endregion

        #region Process

        private void StartLoadAirports(EtopsArea area)
        {
            var bg = new BackgroundWorker();
            bg.DoWork += LoadAirports;
            bg.RunWorkerCompleted += LoadAirportsCompleted;
            bg.RunWorkerAsync(area);
        }

        private void LoadAirportsCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                ShowEtopsError();
            }
            else if (e.Result is EtopsArea)
            {
                var loadedArea = (EtopsArea)e.Result;

                // the area may have been changed by the user before load completed
                if (m_editArea != null && m_editArea.OriginalName.Equals(loadedArea.Name))
                {
                    m_editArea.SetAirports(loadedArea.Airports);
                }
            }
        }

        private void LoadAirports(object sender, DoWorkEventArgs e)
        {
            var area = (EtopsArea)e.Argument;

            // Runs on the worker thread and writes into the area object held by the list. The edit
            // copy cloned at selection time does not get these airports until
            // LoadAirportsCompleted runs.
            area.SetAirports(m_etopsAreaManager.GetEtopsAirports(area.OriginalName, false));

            e.Result = area;
        }

        #region Error

        private void ShowEtopsError()
        {
            MessageBox.Show("An error occurred during read or write of Etops area data.", "Error", MessageBoxButton.OK, MessageBoxImage.Error);
        }

        #endregion Error

        private bool AreaNameExists(string name)
        {
            // The comparison is ordinal and case sensitive, so names that differ only in case both
            // count as free.
            foreach (var area in Areas)
            {
                if (area.Name.Equals(name))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Checks if it is ok to leave the currently edited (if any) area. This is used to evaluate if areas should
        /// be changed by user clicking on another area in the list.
        /// </summary>
        private bool AllowFocusOtherArea()
        {
            // Nothing savable has changed, or the change could not be saved anyway (invalid or
            // duplicate name), so the user can leave without a prompt and those edits are dropped.
            if (!SaveAreaEnabled())
            {
                return true;
            }

            var result = MessageBox.Show($"Save changes to '{m_editArea.Name}'?", "Save changes", MessageBoxButton.YesNoCancel, MessageBoxImage.Question);

            switch (result)
            {
                case MessageBoxResult.Cancel:
                    return false;
                case MessageBoxResult.Yes:
                    return SaveArea();
                case MessageBoxResult.No:
                    return true;
                // Any result other than Yes or No, for example closing the dialog, is treated like
                // Cancel and keeps the current area.
                default:
                    return false;
            }
        }

        private void RaiseEditStates()
        {
            RaisePropertyChanged(() => EditEnabled);
            RaisePropertyChanged(() => EditText);
            RaisePropertyChanged(() => DeleteAreaCommand);
            RaisePropertyChanged(() => SaveAreaCommand);
            RaisePropertyChanged(() => AddAirportCommand);
        }

        /// <summary>
        /// Adds a new area into the Etops Area list by creating a <see cref="EtopsArea"/> object to edit and
        /// focuses the Name textbox control.
        /// </summary>
        private void AddArea()
        {
            if (AllowFocusOtherArea())
            {
                // The second argument presumably marks the area as new; State reads ExistsInDb and
                // shows "Add new area". SelectedArea is not changed, so it still points at the
                // previously selected list entry.
                EditArea = new EtopsArea("", true);

                IsAreaNameFocused = true;
            }
        }

        /// <summary>
        /// Deletes the Etops area that is currently being edited.
        /// </summary>
        private void DeleteArea()
        {
            // Confirm that user wants to delete area
            if (m_editArea.ExistsInDb)
            {
                if (MessageBox.Show($"Do you want to delete area '{m_editArea.Name}'",
                    "Confirm", MessageBoxButton.YesNo, MessageBoxImage.Warning) == MessageBoxResult.No)
                {
                    return;
                }
            }

            // This runs even for an area that was never stored; in that case the manager is asked
            // to delete OriginalName and the confirmation above is skipped.
            if (!m_etopsAreaManager.DeleteArea(m_editArea.OriginalName))
            {
                ShowEtopsError();
                return;
            }

            if (m_editArea.ExistsInDb)
            {
                // Removes m_selectedArea, not the edit copy, because the list holds the selected
                // object and EditArea is only a clone of it.
                m_areas.Remove(m_selectedArea);
            }
        }

        // Saves the edited area while a progress entry is shown. If any database operation fails,
        // the progress entry is ended and an error message is shown to the user.
        private bool SaveArea()
        {
            bool saveFailed = false;
            Guid savingAreaProgressID = Guid.NewGuid();

            try
            {
                ASLoadHelper.StartManualIndeterminateLoad(SavingAreaString, SavingAreaString, savingAreaProgressID);
                m_BlockAreaSelection = true;   // Prohibit users changing selected area while doing async save operation
                if (!m_editArea.ExistsInDb)   // This is a new area and needs to be added to the database and in the view model
                {
                    // try to update database and set saveFailed to indicate if failed
                    saveFailed = !m_etopsAreaManager.AddArea(m_editArea.Name, m_editArea.AirportIcaoCodes);

                    if (saveFailed)
                    {
                        return false;
                    }
                    Areas.InsertSorted(m_editArea);
                }
                else // Area is being updated in the database
                {
                    if (m_editArea.NameChanged)
                    {
                        // If renaming fails the airports are not updated
                        saveFailed = !m_etopsAreaManager.RenameArea(m_editArea.OriginalName, m_editArea.Name);
                        if (saveFailed)
                        {
                            return false;
                        }
                    }

                    if (m_editArea.AirportsChanged)
                    {
                        // Uses the new name, because a rename done just above already moved the
                        // area in the database; if only airports changed, Name still equals
                        // OriginalName.
                        saveFailed = !m_etopsAreaManager.UpdateAreaAirports(m_editArea.Name, m_editArea.AirportIcaoCodes);
                        if (saveFailed)
                        {
                            return false;
                        }
                    }

                    // Swaps the old list entry for the edited copy, so m_editArea becomes the
                    // stored area object itself; assigning it to SelectedArea afterwards then
                    // clones it again into a fresh EditArea.
                    Areas.ReplaceSorted(m_selectedArea, m_editArea);
                }

                // SetSaved is called before the reselection so that SaveAreaEnabled is false in
                // AllowFocusOtherArea and the save prompt does not reappear for the area just
                // saved.
                m_editArea.SetSaved();
                m_BlockAreaSelection = false;
                // The flag must be cleared before this assignment, because SelectedArea's setter
                // ignores the value while selection is blocked and the list would keep pointing at
                // the old object.
                SelectedArea = m_editArea;
                return true;
            }
            finally { 
                m_BlockAreaSelection = false;
                ASLoadHelper.LoadEnded(SavingAreaString, savingAreaProgressID);
                if (saveFailed)
                {
                    ShowEtopsError();
                }
            }
        }

        /// <summary>
        /// Adds the current SelectedAirport to EditArea
        /// </summary>
        private void AddAirport()
        {
            // Adding to the collection may not raise PropertyChanged on the area, so the edit
            // states are raised explicitly below.
            m_editArea.Airports.Add(new EEtopsAirport()
            {
                ICAO = m_selectedAirport.Airport.Identifier,
                IATA = m_selectedAirport.Airport.IATA,
                Name = m_selectedAirport.Airport.Name
            });

            // Reset selected airport
            SelectedAirport = null;
            // Clearing the search string also raises LazyAirports, so the selector list resets
            // along with the selection.
            AirportSearchString = null;

            RaiseEditStates();
        }

        private IEnumerable<IAirport> sortAirports(string searchString, IEnumerable<IAirport> airports)
        {
            if (!String.IsNullOrWhiteSpace(searchString))
            {
                // With a search string, a better match weight comes first and the ICAO identifier
                // breaks ties. Otherwise the list is ordered by identifier only.
                return airports
                    .OrderBy(airport => airport.SearchStringMatchWeight(searchString))
                    .ThenBy(airport => airport.Identifier);
            }
            else
            {
                return airports.OrderBy(airport => airport.Identifier);
            }
        }

        #endregion

        #region Change Tracker

        private void AreaPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            RaiseEditStates();
        }

        #endregion

        #region Ribbon

        private void CreateRibbon()
        {
            m_ribbonGroup = new ASRibbonContextPageGroup()
            {
                Header = RibbonStringResources.Ribbon_DataPage_NavDataGroup_EtopsAreas,
                ContextColor = System.Windows.Media.Colors.Yellow,
                Visibility = Visibility.Visible
            };

            ARibbonPage page = new ARibbonPage(RibbonStringResources.Ribbon_DataPage_NavDataGroup_EtopsAreas, true);
            ARibbonGroup group = new ARibbonGroup(RibbonStringResources.Ribbon_DataPage_NavDataGroup_EtopsAreas);

            ARibbonBigButtonItem saveAreaButton = new ARibbonBigButtonItem()
            {
                Text = "Save",
                LargeImage = BitmapLoader.Instance.Load("ETOPS area save.png", ImageCategory.PngLarge),
                CommandBinding = new Binding("SaveAreaCommand") { Source = this },
                ToolTip = "Ctrl + S"
            };

            ARibbonBigButtonItem addAreaButton = new ARibbonBigButtonItem()
            {
                Text = "Add",
                LargeImage = BitmapLoader.Instance.Load("ETOPS area new.png", ImageCategory.PngLarge),
                CommandBinding = new Binding("AddAreaCommand") { Source = this }
            };

            ARibbonBigButtonItem delAreaButton = new ARibbonBigButtonItem()
            {
                Text = "Delete",
                LargeImage = BitmapLoader.Instance.Load("ETOPS area delete.png", ImageCategory.PngLarge),
                CommandBinding = new Binding("DeleteAreaCommand") { Source = this }
            };

            group.Items.Add(addAreaButton);
            group.Items.Add(delAreaButton);
            group.Items.Add(saveAreaButton);

            page.Groups.Add(group);
            m_ribbonGroup.Pages.Add(page);

            m_ribbonPageGroups = new ObservableCollection<ASRibbonContextPageGroup>() { m_ribbonGroup };
        }




        private void ReloadAreas()
        {
            // Only area names are loaded here; each area's airports are fetched the first time it
            // is selected.
            m_areas = new EtopsAreas(m_etopsAreaManager.GetAreaNames());
            RaiseEditStates();
        }
        #endregion

        #region Region ViewModel<->Model variables

        /// <summary>
        /// Strings to use when creating progress bar entries
        /// </summary>
        private const string SavingAreaString = "Saving Etops area";

        private ASRibbonContextPageGroup m_ribbonGroup;
        private ObservableCollection<ASRibbonContextPageGroup> m_ribbonPageGroups;

        private readonly MEtopsAreaManager m_etopsAreaManager;

        private EtopsAreas m_areas;
        private EtopsArea m_editArea;
        private EtopsArea m_selectedArea;
        private NewAirportDisplayItem m_selectedAirport;
        string m_airportSearchString;

        private bool m_ShouldIncludeVFRAirportsInAptList;
        private bool m_BlockAreaSelection;
        private bool m_IsAirportSelectorFocused;
        private bool m_isAreaNameFocused;
        private AirportManager m_AirportManagerInstance;

        private static void HandleError(string message, Exception exception)
        {
            ASLogManager.Instance.GetLogger(typeof(ASSubject)).CriticalError(message, exception);
            MessageBox.Show(message, "Error", MessageBoxButton.OK, MessageBoxImage.Error);
        }

        /// <summary>
        /// This describes the current state of the edit dialog:
        /// Disabled: it is disabled when there is not area selected in the managers grid
        /// New: when edit dialog is new since add new button was pressed and the contents has not been submitted to the database
        /// Edit: when user is editing one of the existing area grid
        /// </summary>
        private enum EditState
        {
            Disabled,   
            New,  
            Edit
        }

        public AirportManager AirportManagerInstance
        {
            get
            {
                if (m_AirportManagerInstance == null)
                {
                    // The instance is created once, with the time of first use, and reused after
                    // that; later changes to the date are not picked up.
                    m_AirportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, AssociatedUser);
                }

                return m_AirportManagerInstance;
            }
        }
        #endregion
    }
}
