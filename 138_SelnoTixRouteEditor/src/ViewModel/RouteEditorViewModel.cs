/*
 * View model for a route editor: it loads stored routes from a CSV source into list items, tracks
 * which ones the user has marked, and saves them back by rewriting the whole route list. Loading
 * runs on a worker thread behind a busy indicator, which ReloadRoutes raises and clears. Ribbon
 * buttons and bound commands open child dialogs for editing, import, export, messages and
 * search-and-replace; each dialog is a fresh child view model plus a WindowState property the view
 * binds to. Dialog results come back through Finished-style events and end in SaveRoutes, which
 * can reload the list afterwards. Own events let the view follow map settings, the selected route,
 * the selected NAV cycle and changes in route state.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using ASInterfaces.UserInterfaces;
using SelnoTix.RouteEditor.SearchAndReplace;
using SelnoTix.RouteEditor.ViewModel.Converters;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.NavCycleSelector;
using SelnoTix.Utility.ASErrorHandling;
using GalaSoft.MvvmLight.Command;
using Microsoft.Windows.Controls;
using Forms = System.Windows.Forms;
using RelayCommand = GalaSoft.MvvmLight.Command.RelayCommand;

namespace SelnoTix.RouteEditor.ViewModel
{
  #region RouteEditorViewModel
  /// <summary>
  /// Main view model of the route editor module; it holds the loaded routes, the selected NAV cycle
  /// and one view model plus window state per child dialog.
  /// </summary>
  public class RouteEditorViewModel : ASMainViewModelBase
  {
    #region Private Fields
    private NAVCycleViewItem m_SelectedNavCycle;

    private ObservableCollection<NAVCycleViewItem> _navCycles;

    private ObservableCollection<RouteListViewItem> _routes = new ObservableCollection<RouteListViewItem>();
    /// <summary>
    /// Running counter for list item ids; it is never reset, so ids stay unique across reloads,
    /// e.g. a first load of three routes gets 0, 1, 2 and the next reload gets 3, 4, 5.
    /// </summary>
    private int _routeListViewItemId;

    /// <summary>
    /// Assigned from outside through FilteredRoutes; it is the set that select-all and
    /// search-and-replace act on, while Routes is the full list that gets saved.
    /// </summary>
    private IEnumerable<RouteListViewItem> _filteredRoutes;
    private RouteListViewItem _selectedRoute;
    private bool m_ShouldShowFIRBorders;

    #region Busy Indicator

    private bool _isBusy;
    private string _isBusyDescription;

    #endregion

    #region Command members

    private RelayCommand _deleteRoutesCommand;
    private RelayCommand _reloadRoutesCommand;
    private RelayCommand _validateRoutesCommand;
    private RelayCommand _exportRoutesCommand;
    private RelayCommand _importRoutesCommand;
    private RelayCommand<RouteListViewItem> _editRouteCommand;
    private RelayCommand<RouteListViewItem> _validateRouteCommand;
    private RelayCommand _searchAndReplaceCommand;
    private RelayCommand _createNewRouteCommand;

    #endregion

    private string _errorMessage;
    private WindowState _errorViewWindowState;
    private ExportRoutesViewModel _exportRoutesViewModel;
    private WindowState _exportRoutesViewWindowState;
    private ImportRoutesViewModel _importRoutesViewModel;
    private WindowState _importRoutesViewWindowState;
    private MessageViewModel _messageViewModel;
    private WindowState _messageViewWindowState;
    private WindowState _editRouteWindowState;
    private EditRouteViewModel _editRouteViewModel;
    private WindowState _searchAndReplaceWindowState;
    private SearchAndReplaceViewModel _searchAndReplaceViewModel;

    #endregion

    #region Events

    public event EventHandler<MapPropertiesEventArgs> MapPropertiesChanged;

    public event EventHandler<SelectedRouteChangedEventArgs> SelectedRouteChanged;

    public event EventHandler RoutesStateChanged;

    /// <summary>
    /// Relays SearchItemFound from the current search-and-replace dialog to whoever listens on this
    /// view model.
    /// </summary>
    internal event EventHandler<SearchItemFoundEventArgs> SearchItemFound;

    internal event EventHandler SelectedNavCycleChanged;

    #endregion

    #region Ctor

    /// <summary>
    /// The user comes from the base class's AssociatedUser and is passed to every loader and saver.
    /// Building the ribbon here reads the command properties, so those commands are created during
    /// construction.
    /// </summary>
    public RouteEditorViewModel(IModule module)
      : base(module)
    {
      User = AssociatedUser;
      module.RibbonContent.Add(CreateRibbonContent());
    }

    #endregion

    #region Public Methods

    /// <summary>
    /// Handler for the view's Loaded event; NAV cycles are set up before the routes load, and the
    /// route load itself finishes asynchronously.
    /// </summary>
    public void RouteEditorViewLoaded(object sender, System.Windows.RoutedEventArgs e)
    {
      InitializeNAVCycles();
      ReloadRoutes();
    }

    #endregion

    #region Private Methods

    #region Ribbon

    /// <summary>
    /// Builds one context page with two groups: route actions (new route, find and replace) and
    /// import/export, each button bound to its lazily created command.
    /// </summary>
    private ASRibbonContextPageGroup CreateRibbonContent()
    {
      var ribbonContextPageGroup = new ASRibbonContextPageGroup
      {
        Header = "Route Editor",
        ContextColor = System.Windows.Media.Colors.LightSkyBlue,
      };

      var ribbonPage = new ARibbonPage("Route Editor", true);

      var routeEditorRibbonGroup = new ARibbonGroup("Route Editor");
      var newRouteButton =
        new ARibbonBigButtonItem("Create new route", CreateNewRouteCommand, "RouteEditorNewRoute.png")
        {
          ToolTip = "Create a new route"
        };
      var searchAndReplaceRoutesButton = new ARibbonBigButtonItem("Find and replace", SearchAndReplaceCommand, "RouteEditorFindAndReplace.png")
      {
        ToolTip = "Find and replace text in the route database"
      };
      routeEditorRibbonGroup.Items.Add(newRouteButton);
      routeEditorRibbonGroup.Items.Add(searchAndReplaceRoutesButton);

      var routeImportExportRibbonGroup = new ARibbonGroup("Import/Export");

      var exportRoutesButton = new ARibbonBigButtonItem("Export routes", ExportRoutesCommand, "RouteEditorExportRoutes.png")
      {
        ToolTip = "Export selected routes to a file"
      };
      var importRoutesButton = new ARibbonBigButtonItem("Import routes", ImportRoutesCommand, "RouteEditorImportRoutes.png")
      {
        ToolTip = "Import routes from a file"
      };
      // Buttons appear in the order they are added, so Import comes before Export even though
      // Export is built first.
      routeImportExportRibbonGroup.Items.Add(importRoutesButton);
      routeImportExportRibbonGroup.Items.Add(exportRoutesButton);

      ribbonPage.Groups.Add(routeEditorRibbonGroup);
      ribbonPage.Groups.Add(routeImportExportRibbonGroup);
      ribbonContextPageGroup.Pages.Add(ribbonPage);

      return ribbonContextPageGroup;
    }

    #endregion


    #region NAV
    /// <summary>
    /// Wraps every installed NAV data set in a view item for the selector and preselects the most
    /// recent data set valid at the current UTC time.
    /// </summary>
    private void InitializeNAVCycles()
    {
      var installedNavData = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
      var navData = installedNavData.GetAllNAVDataSets().ToList();

      var cycleViewItems = new List<NAVCycleViewItem>();

      foreach (var dataSet in navData.ToList())
      {
        cycleViewItems.Add(new NAVCycleViewItem(dataSet));
      }

      NavCycles = new ObservableCollection<NAVCycleViewItem>(cycleViewItems);
      // The preselected item is a new wrapper, not one of the instances in NavCycles.
      SelectedNavCycle = new NAVCycleViewItem(installedNavData.GetMostRecentValidNAVDataSet(DateTime.UtcNow, false));
    }

    /// <summary>
    /// Each get builds a new Lazy that reads NavCycles only when its Value is first requested on
    /// that instance.
    /// </summary>
    public Lazy<ObservableCollection<NAVCycleViewItem>> LazyNavCycles
    {
      get
      {
        return new Lazy<ObservableCollection<NAVCycleViewItem>>(
          () => NavCycles);
      }
    }

    public ObservableCollection<NAVCycleViewItem> NavCycles
    {
      get { return _navCycles; }
      private set
      {
        _navCycles = value;
        RaisePropertyChanged("NavCycles");
      }
    }

    /// <summary>
    /// Besides its own change notice, the setter refreshes the three derived date strings and
    /// raises SelectedNavCycleChanged, in that order.
    /// </summary>
    public NAVCycleViewItem SelectedNavCycle
    {
      get { return m_SelectedNavCycle; }
      set
      {
        m_SelectedNavCycle = value;
        RaisePropertyChanged("SelectedNavCycle");
        RaisePropertyChanged(() => SelectedNavCycleValidFrom);
        RaisePropertyChanged(() => SelectedNavCycleValidTo);
        RaisePropertyChanged(() => SelectedNavCycleCreated);
        OnSelectedNavCycleChanged();
      }
    }

    /// <summary>
    /// These fall back to an empty string while no cycle is selected, so bindings show blank text.
    /// </summary>
    public string SelectedNavCycleValidFrom => (SelectedNavCycle == null) ? "" : SelectedNavCycle.ValidFrom;
    public string SelectedNavCycleValidTo => (SelectedNavCycle == null) ? "" : SelectedNavCycle.ValidTo;
    public string SelectedNavCycleCreated => (SelectedNavCycle == null) ? "" : SelectedNavCycle.Created;

    #endregion

    #region Data Loading

    /// <summary>
    /// Runs on a worker thread from ReloadRoutes. Any exception from loading or converting is
    /// logged at debug level and yields an empty list, so the caller always gets a sequence.
    /// </summary>
    private IEnumerable<RouteListViewItem> LoadDataFromSource()
    {
      try
      {
        var dataLoader = new CSVFileRouteDataLoader(User);
        return ConvertRoutes(dataLoader.LoadRoutes());
      }
      catch (Exception e)
      {
        ASLogManager.Instance.GetLogger(typeof(RouteEditorViewModel)).Debug(e.ToString());
      }

      //Otherwise return empty list
      return new List<RouteListViewItem>();
    }

    /// <summary>
    /// Converts stored routes to list items, gives each one the next id and hooks its mark-changed
    /// event. A null input gives an empty list.
    /// </summary>
    private IEnumerable<RouteListViewItem> ConvertRoutes(IEnumerable<clsStoredRoute> routes)
    {
      if (routes == null)
        return new List<RouteListViewItem>();

      var converter = new LegacyStoredRouteToRouteListViewItemConverter();
      var convertedRoutes = converter.ConvertRoutes(routes).ToList();
      foreach (var convertedRoute in convertedRoutes)
      {
        // Give the routes a unique id
        convertedRoute.Id = _routeListViewItemId++;
        // Removing before adding keeps the handler attached at most once per item from this view
        // model.
        convertedRoute.IsMarkedForActionChangedEvent -= IsMarkedForActionChangedEvent;
        convertedRoute.IsMarkedForActionChangedEvent += IsMarkedForActionChangedEvent;
      }
      return convertedRoutes;
    }

    /// <summary>
    /// Marking or unmarking a route changes whether Validate and Delete may run, so their
    /// CanExecute is re-queried.
    /// </summary>
    private void IsMarkedForActionChangedEvent(object sender, EventArgs e)
    {
      UpdateCanExecuteCommands();
    }

    public string Title { get; set; }
    /// <summary>
    /// Filters the full Routes list, not FilteredRoutes, and builds a new list on each read, so
    /// callers that read it twice filter twice.
    /// </summary>
    public List<RouteListViewItem> RoutesMarkedForAction => Routes.Where(r => r.IsMarkedForAction).ToList();

    public IEnumerable<RouteListViewItem> FilteredRoutes
    {
      get { return _filteredRoutes; }
      set
      {
        _filteredRoutes = value;
        RaisePropertyChanged("FilteredRoutes");
      }
    }

    public ObservableCollection<RouteListViewItem> Routes
    {
      get { return _routes; }
      set
      {
        _routes = value;
        RaisePropertyChanged("Routes");
      }
    }

    /// <summary>
    /// Setting this raises SelectedRouteChanged with the new value, null included.
    /// </summary>
    public RouteListViewItem SelectedRoute
    {
      get { return _selectedRoute; }
      set
      {
        _selectedRoute = value;
        RaisePropertyChanged("SelectedRoute");
        OnSelectedRouteChanged(SelectedRoute);
      }
    }

    private void OnSelectedRouteChanged(RouteListViewItem selectedRoute)
    {
      var args = new SelectedRouteChangedEventArgs(selectedRoute);
      var handler = SelectedRouteChanged;
      handler?.Invoke(this, args);
    }

    #endregion

    #region Properties for Map Settings

    /// <summary>
    /// Changing the flag notifies bindings and then sends a MapPropertiesChanged event carrying the
    /// current map settings.
    /// </summary>
    public bool ShouldShowFIRBorders
    {
      get { return m_ShouldShowFIRBorders; }
      set
      {
        m_ShouldShowFIRBorders = value;
        RaisePropertyChanged(() => ShouldShowFIRBorders);
        RefreshMapView();
      }
    }

    private void RefreshMapView()
    {
      RaiseMapPropertiesChanged();
    }

    private void RaiseMapPropertiesChanged()
    {
      MapPropertiesChanged?.Invoke(this,
        new MapPropertiesEventArgs
        {
          ShouldShowFIRBorders = ShouldShowFIRBorders,
        });
    }

    #endregion


    #region Busy Indicator
    public bool IsBusy
    {
      get { return _isBusy; }
      set
      {
        _isBusy = value;
        RaisePropertyChanged("IsBusy");
      }
    }
    public string IsBusyDescription
    {
      get { return _isBusyDescription; }
      set
      {
        _isBusyDescription = value;
        RaisePropertyChanged("IsBusyDescription");
      }
    }
    #endregion

    #region Delete Routes Command

    /// <summary>
    /// Asks for confirmation first; the deletion only happens through the accept action given to
    /// the message dialog.
    /// </summary>
    private void DeleteRoutes()
    {
      var numberOfRoutesToDelete = RoutesMarkedForAction.Count;
      ShowMessage($"Are you sure you want to delete the selected route(s)?{Environment.NewLine}({numberOfRoutesToDelete} route(s) selected", MessageType.OkCancel, SeverityLevel.Warning, () => ExecuteDeleteRoutes());
    }

    /// <summary>
    /// Deleting works by saving every route that is not marked and then reloading, so the marked
    /// ones drop out of the store. The query is lazy and is evaluated each time SaveRoutes
    /// enumerates it.
    /// </summary>
    private void ExecuteDeleteRoutes()
    {
      var routesToSave = Routes.Where(r => !r.IsMarkedForAction);
      SaveRoutes(routesToSave, true);
    }

    #region DeleteRoutesCommand

    /// <summary>
    /// Gets the DeleteRoutesCommand.
    /// </summary>
    public RelayCommand DeleteRoutesCommand
    {
      get
      {
        return _deleteRoutesCommand
            ?? (_deleteRoutesCommand = new RelayCommand(DeleteRoutes, DeleteRoutes_CanExecute));
      }
    }

    /// <summary>
    /// Enabled only while at least one route is marked; UpdateCanExecuteCommands makes the UI
    /// re-check this.
    /// </summary>
    private bool DeleteRoutes_CanExecute()
    {
      if (RoutesMarkedForAction.Count > 0)
      {
        return true;
      }

      return false;
    }

    #endregion

    #endregion

    #region Reload Routes Command

    /// <summary>
    /// Shows the busy indicator, waits half a second, loads on the thread pool, then replaces
    /// Routes with a new collection and raises RoutesStateChanged. The await continues on the
    /// caller's synchronization context, so when started from the UI thread the Routes assignment
    /// happens there. LoadDataFromSource catches its own errors, so IsBusy is reset after a failed
    /// load as well.
    /// </summary>
    private async void ReloadRoutes()
    {
      IsBusy = true;
      IsBusyDescription = "Loading routes";

      //Add a Delay to make sure the busyindicator is visible
      await Task.Delay(500);
      var routes = await Task.Run(() => LoadDataFromSource());
      Routes = new ObservableCollection<RouteListViewItem>(routes);
      OnRoutesStateChanged();
      IsBusy = false;
    }

    #region ReloadRoutesCommand

    /// <summary>
    /// Gets the ReloadRoutesCommand.
    /// </summary>
    public RelayCommand ReloadRoutesCommand
    {
      get
      {
        return _reloadRoutesCommand
            ?? (_reloadRoutesCommand = new RelayCommand(ReloadRoutes, ReloadRoutes_CanExecute));
      }
    }

    private bool ReloadRoutes_CanExecute()
    {
      return true;
    }

    #endregion

    #endregion

    #region Export Routes Command

    /// <summary>
    /// Requires at least one marked route. If only part of the list is marked, the user must
    /// confirm that a partial export is intended before the export dialog opens.
    /// </summary>
    private void ExportRoutes()
    {
      const string title = "Export routes";
      if (!RoutesMarkedForAction.Any())
      {
        Forms.MessageBox.Show("No routes selected." + Environment.NewLine + "You need to select the routes to export.", title);
        return;
      }

      // Example: 10 routes loaded and 4 marked, so 10 > 4 and the Yes/No prompt appears; with all
      // 10 marked it is skipped.
      if ((Routes.Count > RoutesMarkedForAction.Count) &&
        Forms.MessageBox.Show("Your are about to export a selection of routes." + Environment.NewLine +
          "If you want to export all routes make sure to remove all filters and choose 'All routes' in the 'Show routes' selector before selecting the routes to export." + Environment.NewLine + "Do you want to continue?",
          title, Forms.MessageBoxButtons.YesNo,
          Forms.MessageBoxIcon.Warning) == Forms.DialogResult.No)
        return;

      ShowExportRoutesView();
    }

    #region ExportRoutesCommand

    /// <summary>
    /// Gets the ExportRoutesCommand.
    /// </summary>
    public RelayCommand ExportRoutesCommand
    {
      get
      {
        return _exportRoutesCommand
            ?? (_exportRoutesCommand = new RelayCommand(ExportRoutes, ExportRoutes_CanExecute));
      }
    }

    private bool ExportRoutes_CanExecute()
    {
      return true;
    }

    #endregion
    #endregion

    #region Import Routes

    private void ImportRoutes()
    {
      ShowImportRoutesView();
    }
    #region ImportRoutesCommand
    /// <summary>
    /// Gets the ImportRoutesCommand.
    /// </summary>
    public RelayCommand ImportRoutesCommand
    {
      get
      {
        return _importRoutesCommand
            ?? (_importRoutesCommand = new RelayCommand(ImportRoutes, ImportRoutes_CanExecute));
      }
    }

    private bool ImportRoutes_CanExecute()
    {
      return true;
    }
    #endregion
    #endregion

    #region Edit route command

    private void EditRoute(RouteListViewItem route)
    {
      ShowEditRouteView(route);
    }

    #region EditRouteCommand
    /// <summary>
    /// Gets the EditRouteCommand.
    /// </summary>
    public RelayCommand<RouteListViewItem> EditRouteCommand
    {
      get
      {
        return _editRouteCommand
            ?? (_editRouteCommand = new RelayCommand<RouteListViewItem>(EditRoute, EditRoute_CanExecute));
      }
    }

    /// <summary>
    /// A null parameter disables the command, so the edit dialog only opens for an actual list
    /// item.
    /// </summary>
    private bool EditRoute_CanExecute(RouteListViewItem route)
    {
      return route != null;
    }
    #endregion
    #endregion

    #region Validate Routes Command
    /// <summary>
    /// Validates the marked routes against the selected NAV cycle's data set, clears every mark,
    /// then saves the whole Routes list, not only the validated ones. Validation and save run on
    /// the thread pool.
    /// </summary>
    private async void ValidateRoutesAndSave()
    {
      IsBusy = true;
      IsBusyDescription = "Validating routes";

      try
      {
        var validator = new RouteValidator();
        var routeSaver = new CSVFileRouteDataSaver(User);

        // A failed save result opens the error view with its message; an exception is only logged.
        // The finally block always clears the busy state and raises RoutesStateChanged.
        SaveRoutesResult result = await Task.Run(() =>
                    {
                      validator.ValidateRoutes(User, RoutesMarkedForAction, SelectedNavCycle.DataSet);

                      // Set to false to avoid checking the routes again if the user wants to save the route later
                      SetMarkedForActionForAllRoutes(false);

                      return routeSaver.SaveRoutes(Routes);
                    });

        if (!result.IsSuccess)
        {
          ShowErrorView(result.Message);
          ASLogManager.Instance.GetLogger(typeof(RouteEditorViewModel)).Debug(result.Message + Environment.NewLine + result.Error);
        }
      }
      catch (Exception ex)
      {
        ASLogManager.Instance.GetLogger(typeof(RouteEditorViewModel)).Debug(ex.ToString());
      }
      finally
      {
        IsBusy = false;
        OnRoutesStateChanged();
      }
    }

    /// <summary>
    /// Sets the same mark on every route in Routes, filtered or not.
    /// </summary>
    private void SetMarkedForActionForAllRoutes(bool isMarkedForAction)
    {
      foreach (var route in Routes)
      {
        route.IsMarkedForAction = isMarkedForAction;
      }
    }

    /// <summary>
    /// Same flow as ValidateRoutesAndSave for one route, but marks are left untouched; the full
    /// Routes list is still what gets saved.
    /// </summary>
    private async Task ValidateSingleRouteAndSaveAsync(RouteListViewItem route)
    {
      IsBusy = true;
      IsBusyDescription = "Validating routes";

      try
      {
        var validator = new RouteValidator();
        var routeSaver = new CSVFileRouteDataSaver(User);

        SaveRoutesResult result = await Task.Run(() =>
        {
          validator.ValidateRoutes(User, new List<RouteListViewItem> { route }, SelectedNavCycle.DataSet);

          return routeSaver.SaveRoutes(Routes);
        });

        if (!result.IsSuccess)
        {
          ShowErrorView(result.Message);
          ASLogManager.Instance.GetLogger(typeof(RouteEditorViewModel)).Debug(result.Message + Environment.NewLine + result.Error);
        }
      }
      catch (Exception ex)
      {
        ASLogManager.Instance.GetLogger(typeof(RouteEditorViewModel)).Debug(ex.ToString());
      }
      finally
      {
        IsBusy = false;
        OnRoutesStateChanged();
      }
    }

    /// <summary>
    /// Synchronous entry point for the command; it starts the async method, which runs until its
    /// first await before this returns.
    /// </summary>
    private void ValidateSingleRouteAndSave(RouteListViewItem route)
    {
      ValidateSingleRouteAndSaveAsync(route).GetAwaiter();
    }

    private bool ValidateRoute_CanExecute(RouteListViewItem route)
    {
      return route != null;
    }

    /// <summary>
    /// Saves the given routes synchronously on the calling thread and, on success, clears IsDirty
    /// on each of them. A failed result opens the error view; an exception is logged. The finally
    /// block clears IsBusy and, when asked, starts a reload, which raises the busy indicator again.
    /// </summary>
    private void SaveRoutes(IEnumerable<RouteListViewItem> routes, bool reloadAfterSave)
    {
      IsBusy = true;
      IsBusyDescription = "Saving routes";

      try
      {
        var saver = new CSVFileRouteDataSaver(User);
        SaveRoutesResult result = saver.SaveRoutes(routes);

        if (result.IsSuccess)
        {
          // The sequence is enumerated again here, so a lazy query passed in is evaluated a second
          // time.
          foreach (var route in routes)
          {
            route.IsDirty = false;
          }
        }
        else
        {
          ShowErrorView(result.Message);
          ASLogManager.Instance.GetLogger(typeof(RouteEditorViewModel)).Debug(result.Message +
                                                                              Environment.NewLine + result.Error);
        }
      }
      catch (Exception ex)
      {
        ASLogManager.Instance.GetLogger(typeof(RouteEditorViewModel)).Debug(ex.ToString());
      }
      finally
      {
        IsBusy = false;
        if (reloadAfterSave)
          ReloadRoutes();
      }
    }

    /// <summary>
    /// Raised after loads, validations and search-and-replace so listeners can refresh state that
    /// depends on the route list.
    /// </summary>
    private void OnRoutesStateChanged()
    {
      var handler = RoutesStateChanged;
      if (handler == null) return;
      handler(this, EventArgs.Empty);
    }

    private void OnSelectedNavCycleChanged()
    {
      var handler = SelectedNavCycleChanged;
      if (handler == null) return;
      handler(this, EventArgs.Empty);
    }

    #region ValidateRoutesCommand

    /// <summary>
    /// Gets the ValidateRoutesCommand.
    /// </summary>
    public RelayCommand ValidateRoutesCommand
    {
      get
      {
        return
          _validateRoutesCommand
          ?? (_validateRoutesCommand = new RelayCommand(ValidateRoutesAndSave, ValidateRoutes_CanExecute));
      }
    }

    private bool ValidateRoutes_CanExecute()
    {
      if (RoutesMarkedForAction.Count > 0)
      {
        return true;
      }

      return false;
    }
    #endregion

    #region ValidateRouteCommand

    /// <summary>
    /// Gets the ValidateRouteCommand.
    /// </summary>
    public RelayCommand<RouteListViewItem> ValidateRouteCommand
    {
      get
      {
        return _validateRouteCommand
            ?? (_validateRouteCommand = new RelayCommand<RouteListViewItem>(ValidateSingleRouteAndSave, ValidateRoute_CanExecute));
      }
    }

    #endregion

    #endregion

    #region Search and replace

    #region SearchAndReplaceCommand

    /// <summary>
    /// Gets the SearchAndReplaceCommand.
    /// </summary>
    public RelayCommand SearchAndReplaceCommand
    {
      get
      {
        return _searchAndReplaceCommand
            ?? (_searchAndReplaceCommand = new RelayCommand(ShowSearchAndReplaceView, ShowSearchAndReplaceView_CanExecute));
      }
    }
    #endregion
    #endregion
    #region Create new route


    #region CreateNewRouteCommand

    /// <summary>
    /// Gets the CreateNewRouteCommand.
    /// </summary>
    public RelayCommand CreateNewRouteCommand
    {
      get
      {
        return _createNewRouteCommand
            ?? (_createNewRouteCommand = new RelayCommand(CreateNewRoute, CreateNewRoute_CanExecute));
      }
    }

    #endregion

    #endregion

    /// <summary>
    /// A null value, such as an indeterminate checkbox, changes nothing. Otherwise only the routes
    /// in FilteredRoutes are set, and then command availability is refreshed.
    /// </summary>
    public void SetMarkedForActionForAllFilteredRoutes(bool? isChecked)
    {
      if (!isChecked.HasValue) return;
      foreach (var route in FilteredRoutes)
      {
        route.IsMarkedForAction = isChecked.Value;
      }

      UpdateCanExecuteCommands();
    }

    public IUser User { get; }

    /// <summary>
    /// Only Validate and Delete depend on marked routes, so only those two are re-queried.
    /// </summary>
    public void UpdateCanExecuteCommands()
    {
      ValidateRoutesCommand.RaiseCanExecuteChanged();
      DeleteRoutesCommand.RaiseCanExecuteChanged();
    }

    public string ErrorMessage
    {
      get { return _errorMessage; }
      set
      {
        _errorMessage = value;
        RaisePropertyChanged("ErrorMessage");
      }
    }
    public WindowState ErrorViewWindowState
    {
      get { return _errorViewWindowState; }
      set
      {
        _errorViewWindowState = value;
        RaisePropertyChanged("ErrorViewWindowState");
      }
    }
    /// <summary>
    /// A null or empty message closes the error view instead of opening it.
    /// </summary>
    private void ShowErrorView(string errorString)
    {
      ErrorMessage = errorString;
      ErrorViewWindowState = string.IsNullOrEmpty(errorString) ? WindowState.Closed : WindowState.Open;
    }

    public ExportRoutesViewModel ExportRoutesViewModel
    {
      get { return _exportRoutesViewModel; }
      private set
      {
        _exportRoutesViewModel = value;
        RaisePropertyChanged("ExportRoutesViewModel");
      }
    }

    public WindowState ExportRoutesViewWindowState
    {
      get { return _exportRoutesViewWindowState; }
      set
      {
        _exportRoutesViewWindowState = value;
        RaisePropertyChanged("ExportRoutesViewWindowState");
      }
    }

    /// <summary>
    /// Each call creates a new export view model that gets this view model, then opens the window;
    /// Finished only closes it.
    /// </summary>
    private void ShowExportRoutesView()
    {
      ExportRoutesViewModel = new ExportRoutesViewModel(this);
      ExportRoutesViewModel.Finished += ExportRoutesViewModelOnFinished;
      ExportRoutesViewWindowState = WindowState.Open;
    }

    private void ExportRoutesViewModelOnFinished(object sender, EventArgs e)
    {
      ExportRoutesViewWindowState = WindowState.Closed;
    }

    public ImportRoutesViewModel ImportRoutesViewModel
    {
      get { return _importRoutesViewModel; }
      private set
      {
        _importRoutesViewModel = value;
        RaisePropertyChanged("ImportRoutesViewModel");
      }
    }
    public WindowState ImportRoutesViewWindowState
    {
      get { return _importRoutesViewWindowState; }
      set
      {
        _importRoutesViewWindowState = value;
        RaisePropertyChanged("ImportRoutesViewWindowState");
      }
    }

    /// <summary>
    /// Each call creates a new import view model. ImportCompleted triggers the save, and Finished
    /// closes the window.
    /// </summary>
    private void ShowImportRoutesView()
    {
      ImportRoutesViewModel = new ImportRoutesViewModel(this);
      ImportRoutesViewModel.ImportCompleted += ImportRoutesViewModelOnImportCompleted;
      ImportRoutesViewModel.Finished += ImportRoutesViewModelOnFinished;
      ImportRoutesViewWindowState = WindowState.Open;
    }

    /// <summary>
    /// Append saves the current routes followed by the imported ones; any other action saves only
    /// the imported routes, replacing the current list. A null args value is ignored.
    /// </summary>
    private void ImportRoutesViewModelOnImportCompleted(object sender, ImportCompletedEventHandlerArgs args)
    {
      if (args == null) return;
      List<RouteListViewItem> routesToSave;
      if (args.ImportRoutesAction == ImportRoutesAction.Append)
      {
        routesToSave = Routes.ToList();
        routesToSave.AddRange(args.ImportedRoutes);
      }
      else
      {
        routesToSave = args.ImportedRoutes.ToList();
      }
      // SaveRoutes runs synchronously and starts an asynchronous reload in its finally block; the
      // assignment below sets Routes at once, before that reload has finished.
      SaveRoutes(routesToSave, true);
      Routes = new ObservableCollection<RouteListViewItem>(routesToSave);
    }

    private void ImportRoutesViewModelOnFinished(object sender, EventArgs e)
    {
      ImportRoutesViewWindowState = WindowState.Closed;
    }

    public MessageViewModel MessageViewModel
    {
      get { return _messageViewModel; }
      set
      {
        _messageViewModel = value;
        RaisePropertyChanged("MessageViewModel");
      }
    }

    public WindowState MessageViewWindowState
    {
      get { return _messageViewWindowState; }
      set
      {
        _messageViewWindowState = value;
        RaisePropertyChanged("MessageViewWindowState");
      }
    }

    /// <summary>
    /// Opens a new message dialog. When it finishes, the window is closed first and then any action
    /// carried by the Finished args runs; onAccept is handed to MessageViewModel, which decides
    /// what the args carry.
    /// </summary>
    private void ShowMessage(string message, MessageType messageType, SeverityLevel messageSeverityLevel, Action onAccept)
    {
      MessageViewModel = new MessageViewModel(message, messageType, messageSeverityLevel, onAccept);
      MessageViewModel.Finished += (sender, args) =>
        {
          MessageViewWindowState = WindowState.Closed;
          args?.OnFinishedAction?.Invoke();
        };
      MessageViewWindowState = WindowState.Open;
    }

    public EditRouteViewModel EditRouteViewModel
    {
      get { return _editRouteViewModel; }
      private set
      {
        _editRouteViewModel = value;
        RaisePropertyChanged("EditRouteViewModel");
      }
    }

    public WindowState EditRouteWindowState
    {
      get { return _editRouteWindowState; }
      set
      {
        _editRouteWindowState = value;
        RaisePropertyChanged("EditRouteWindowState");
      }
    }

    /// <summary>
    /// Does nothing while no route is selected.
    /// </summary>
    public void EditSelectedRoute()
    {
      if (SelectedRoute == null) return;
      ShowEditRouteView(SelectedRoute);
    }

    /// <summary>
    /// The window is opened before Finished is hooked up, so the subscription relies on the dialog
    /// not finishing during the open.
    /// </summary>
    private void ShowEditRouteView(RouteListViewItem routeToEdit)
    {
      EditRouteViewModel = new EditRouteViewModel(this, routeToEdit);
      EditRouteWindowState = WindowState.Open;
      EditRouteViewModel.Finished += EndEditRoute;
    }

    /// <summary>
    /// Closes the editor first, then saves on the thread pool under the busy indicator. Both save
    /// actions need a non-null route item; any other action only closes the window. A reload
    /// follows either save action, since SaveRoute and SaveRouteAsNewRoute save without one.
    /// </summary>
    private async void EndEditRoute(object sender, RouteEditFinishedEventArgs e)
    {
      EditRouteWindowState = WindowState.Closed;

      IsBusy = true;
      IsBusyDescription = "Saving routes";

      await Task.Run(() =>
        {
          if ((e.AfterRouteEditAction == AfterRouteEditAction.SaveAndReload) && (e.RouteListViewItem != null))
          {
            SaveRoute(e.RouteListViewItem);
          }
          if ((e.AfterRouteEditAction == AfterRouteEditAction.SaveAsNewAndReload) && (e.RouteListViewItem != null))
          {
            SaveRouteAsNewRoute(e.RouteListViewItem);
          }
        });

      IsBusy = false;

      if ((e.AfterRouteEditAction == AfterRouteEditAction.SaveAndReload) || (e.AfterRouteEditAction == AfterRouteEditAction.SaveAsNewAndReload))
      {
        ReloadRoutes();
      }
    }

    /// <summary>
    /// Builds a copy of Routes in which the edited item takes the place of its current entry, then
    /// saves that copy. IsDirty is set before the save, and SaveRoutes clears it on success, so it
    /// stays set only when the save fails.
    /// </summary>
    private void SaveRoute(RouteListViewItem routeListViewItem)
    {
      try
      {
        var routeListToSave = CSVFileRouteDataSaver.ReplaceCurrentRouteInList(new List<RouteListViewItem>(Routes), routeListViewItem).ToList();

        routeListViewItem.IsDirty = true;
        SaveRoutes(routeListToSave, false);
      }
      catch (Exception ex)
      {
        ASLogManager.Instance.GetLogger(typeof(RouteEditorViewModel)).Debug("Error saving route" + Environment.NewLine + ex.ToString());
      }
    }

    /// <summary>
    /// Like SaveRoute, but the edited item is added to a copy of the list; the selected NAV cycle's
    /// data set is also passed to the list helper.
    /// </summary>
    private void SaveRouteAsNewRoute(RouteListViewItem routeListViewItem)
    {
      try
      {
        var routeListToSave = CSVFileRouteDataSaver.AddCurrentRouteToList(new List<RouteListViewItem>(Routes), routeListViewItem, SelectedNavCycle.DataSet).ToList();

        routeListViewItem.IsDirty = true;
        SaveRoutes(routeListToSave, false);
      }
      catch (Exception ex)
      {
        ASLogManager.Instance.GetLogger(typeof(RouteEditorViewModel)).Debug("Error saving route" + Environment.NewLine + ex.ToString());
      }
    }

    private bool CreateNewRoute_CanExecute()
    {
      return true;
    }

    /// <summary>
    /// Opens the editor with no route; EndEditRoute skips saving when the result carries no route
    /// item.
    /// </summary>
    public void CreateNewRoute()
    {
      ShowEditRouteView(null);
    }

    public SearchAndReplaceViewModel SearchAndReplaceViewModel
    {
      get { return _searchAndReplaceViewModel; }
      private set
      {
        _searchAndReplaceViewModel = value;
        RaisePropertyChanged("SearchAndReplaceViewModel");
      }
    }

    public WindowState SearchAndReplaceWindowState
    {
      get { return _searchAndReplaceWindowState; }
      set
      {
        _searchAndReplaceWindowState = value;
        RaisePropertyChanged("SearchAndReplaceWindowState");
      }
    }

    /// <summary>
    /// The dialog searches FilteredRoutes as it is at opening. Found items are relayed through this
    /// view model's SearchItemFound event, and replacement batches are saved at once.
    /// </summary>
    public void ShowSearchAndReplaceView()
    {
      SearchAndReplaceViewModel = new SearchAndReplaceViewModel(FilteredRoutes);
      SearchAndReplaceWindowState = WindowState.Open;
      SearchAndReplaceViewModel.Finished += EndSearchReplace;
      SearchAndReplaceViewModel.SearchItemFound += SearchViewSearchItemFound;
      SearchAndReplaceViewModel.ReplaceItemDataCollectionChanged += SearchViewReplaceItemDataCollectionChanged;
    }

    private bool ShowSearchAndReplaceView_CanExecute()
    {
      return true;
    }

    private void SearchViewSearchItemFound(object sender, SearchItemFoundEventArgs e)
    {
      OnSearchItemFound(e);
    }

    private void SearchViewReplaceItemDataCollectionChanged(object sender, ReplaceItemDataCollectionChangedEventArgs e)
    {
      OnReplaceItemDataChanged(e);
    }

    private void OnSearchItemFound(SearchItemFoundEventArgs searchItemFoundEventArgs)
    {
      SearchItemFound?.Invoke(this, searchItemFoundEventArgs);
    }

    /// <summary>
    /// Applies the replacement list to a copy of all Routes, saves it and reloads.
    /// </summary>
    private void OnReplaceItemDataChanged(ReplaceItemDataCollectionChangedEventArgs replaceItemDataCollectionChangedEventArgs)
    {
      var routesToSave = new List<RouteListViewItem>(Routes);
      routesToSave = CSVFileRouteDataSaver.ReplaceRoutesInList(routesToSave, replaceItemDataCollectionChangedEventArgs.ReplaceItemList).ToList();

      SaveRoutes(routesToSave, true);
    }

    /// <summary>
    /// Closing the dialog also raises RoutesStateChanged so listeners see the state after any
    /// replacements.
    /// </summary>
    private void EndSearchReplace(object sender, EventArgs e)
    {
      SearchAndReplaceWindowState = WindowState.Closed;
      OnRoutesStateChanged();
    }

    #endregion
  }
  #endregion
}
