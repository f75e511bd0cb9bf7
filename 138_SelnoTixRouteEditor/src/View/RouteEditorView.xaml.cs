/*
 * Hosts a grid of routes and a map of the selected route, and keeps both in step with a
 * RouteEditorViewModel taken from the DataContext. When the DataContext changes, the view moves
 * its event handlers from the old model to the new one. Those model events drive the grid's
 * filtering, scrolling and the FIR map layer. The route filter is a key chosen from
 * RouteFilterDescriptorFactory; it is combined with the selected nav cycle and reapplied without
 * losing the user's column filters. The chosen key is saved to a file on unload and read back on
 * construction. A selected route is parsed into points, drawn as map polylines and labels, and the
 * map view is fitted to those labels.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Input;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Controls;
using System.Configuration;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.RouteEditor.ViewModel;
using SelnoTix.RouteEditor.ViewModel.ATCRouteParser;
using SelnoTix.RouteEditor.ViewModel.Helpers;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.UIUtilities.Map;
using ASInterfaces.UserInterfaces;
using ConfigurationUtilities;
using GalaSoft.MvvmLight.Threading;
using Microsoft.Windows.Controls;
using RouteImportExportUtility.Annotations;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;
using Location = Telerik.Windows.Controls.Map.Location;

namespace SelnoTix.RouteEditor.View
{
    /// <summary>
    /// Interaction logic for RouteEditorView.xaml
    /// </summary>
    public partial class RouteEditorView: INotifyPropertyChanged
    {
        #region Private members
        /// <summary>
        /// Both providers stay null when neither map URL is configured, because
        /// InitializeMapProvider returns before creating them.
        /// </summary>
        private MapBoxProvider _firMapProvider;
        private MapBoxProvider _mapProvider;
        private string _selectedRouteFilterKey;
        /// <summary>
        /// Builds the list of filter keys and turns the selected key plus the nav cycle name into
        /// the grid's filter descriptor.
        /// </summary>
        private RouteFilterDescriptorFactory RouteFilterDescriptorFactory { get; set; }
        /// <summary>
        /// Backing store for RouteLines, the map elements of the selected route.
        /// </summary>
        private ObservableCollection<FrameworkElement> _routeLines;
        #endregion

        public event PropertyChangedEventHandler PropertyChanged;

        #region Constructors
        public RouteEditorView(IUser user)
        {
            // The later steps need the named controls, so InitializeComponent must run first. The
            // factory must also exist before SetLastSelectedRouteFilter, because setting
            // SelectedRouteFilterKey calls RefreshGridViewFilter, which touches the grid and the
            // factory.
            InitializeComponent();

            RouteLines = new ObservableCollection<FrameworkElement>();
            RouteFilterDescriptorFactory = new RouteFilterDescriptorFactory();
            SetLastSelectedRouteFilter();
            DataContextChanged += RouteEditorViewDataContextChanged;
            InitializeMapProvider(user);
        }

        private void InitializeMapProvider(IUser user)
        {
            var tileLevelConfigValue = ConfigurationManager.AppSettings["mapMaxTileLevel"];
            // Used when the setting is missing, not a number, or not positive. For example, "18"
            // gives 18, while "0" or "abc" leave 20.
            var mapMaxTileLevel = 20;
            if (!string.IsNullOrEmpty(tileLevelConfigValue) && int.TryParse(tileLevelConfigValue, out var configTileLevel) && configTileLevel > 0)
            {
                mapMaxTileLevel = configTileLevel;
            }
            var configSettings = ConfigurationHelper.GetMapUrlSettings(user);

            // Only when both URLs are blank are no providers added. If just one is blank, both
            // providers are still created.
            if (string.IsNullOrWhiteSpace(configSettings.MapUIrl)
                && string.IsNullOrWhiteSpace(configSettings.FIRMapUrl))
            {
                return;
            }

            _firMapProvider = new MapBoxProvider(configSettings.FIRMapUrl, mapMaxTileLevel);
            _mapProvider = new MapBoxProvider(configSettings.MapUIrl, mapMaxTileLevel);
            routesMap.Providers.Add(_mapProvider);

            // The base map is always added. The FIR layer starts visible only when the settings
            // ask for it, and SetFirMapProvider can toggle it later.
            if (configSettings.DefaultShowFIRMap)
            {
                routesMap.Providers.Add(_firMapProvider);
            }
        }

        private void SetFirMapProvider(MapPropertiesEventArgs mapPropertiesEventArgs)
        {
            // Adds or removes the FIR layer to match the flag from the model's map properties
            // event.
            if (mapPropertiesEventArgs.ShouldShowFIRBorders)
            {
                routesMap.Providers.Add(_firMapProvider);
            }
            else
            { 
                routesMap.Providers.Remove(_firMapProvider);
            }
        }

        private void SetLastSelectedRouteFilter()
        {
            var lastUsedFilterKey = null as string;
            // The saved name is whatever RouteEditorView_OnUnloaded last wrote, the previously
            // selected filter key.
            var lastUsedFilterName = GetLastUsedFilterName();

            // Keys are built only if none exist yet. The later lookups rely on at least one key,
            // because GetFirstAvailableFilterKey calls First.
            if (AvailableRouteFilterKeys == null ||
                !AvailableRouteFilterKeys.Any())
            { 
                InitializeRouteFilters();
            }

            // An empty saved name falls back to the first key. A saved name no longer among the
            // keys also ends at the first key, through GetLastUsedFilterKey.
            lastUsedFilterKey = string.IsNullOrEmpty(lastUsedFilterName) ? GetFirstAvailableFilterKey() : GetLastUsedFilterKey(lastUsedFilterName);
            SelectedRouteFilterKey = lastUsedFilterKey;
        }

        private void RouteEditorViewDataContextChanged(object sender,
            DependencyPropertyChangedEventArgs e)
        {
            // Handlers are detached from the outgoing model so it cannot keep driving this view
            // after it is replaced.
            var oldModel = e.OldValue as RouteEditorViewModel;
            if (oldModel != null)
            {
                oldModel.RoutesStateChanged -= model_RoutesStateChanged;
                oldModel.SearchItemFound -= model_SearchItemFound;
                oldModel.MapPropertiesChanged -= model_MapPropertiesChanged;
                oldModel.SelectedNavCycleChanged -= model_SelectedNavCycleChanged;
                oldModel.SelectedRouteChanged -= model_SelectedRouteChanged;
            }

            var model = DataContext as RouteEditorViewModel;
            if (model != null)
            {
                model.RoutesStateChanged += model_RoutesStateChanged;
                model.SearchItemFound += model_SearchItemFound;
                model.MapPropertiesChanged += model_MapPropertiesChanged;
                model.SelectedNavCycleChanged += model_SelectedNavCycleChanged;
                model.SelectedRouteChanged += model_SelectedRouteChanged;
            }
        }

        /// <summary>
        /// The filter is rebuilt before scrolling, so the grid scrolls within the list as it is
        /// after filtering.
        /// </summary>
        private void model_RoutesStateChanged(object sender, EventArgs e)
        {
            RefreshGridViewFilter();
            ScrollIntoView();
        }

        private void model_SelectedNavCycleChanged(object sender, EventArgs e)
        {
            // The keys are rebuilt and the filter reapplied, because GetSelectedRouteFilter passes
            // the new SelectedNavCycle to the factory. SelectedRouteFilterKey itself is kept.
            InitializeRouteFilters();
            RefreshGridViewFilter();
        }

        private void model_SelectedRouteChanged(object sender, SelectedRouteChangedEventArgs e)
        {
            AfterSelectedRouteChanged(e?.SelectedRoute);
        }

        private void model_SearchItemFound(object sender, SearchAndReplace.SearchItemFoundEventArgs e)
        {
            if (e == null)
            {
                return;
            }
            var routeItem = e.SearchItem;
            if (routeItem == null)
            {
                return;
            }
            var viewModel = DataContext as RouteEditorViewModel;
            if (viewModel == null)
            { 
                return;
            }
            // Selecting the found route in the model and then scrolling brings the search hit into
            // view in the grid.
            viewModel.SelectedRoute = routeItem;
            ScrollIntoView();
        }

        /// <summary>
        /// Does nothing when there is no view model or no selected route.
        /// </summary>
        private void ScrollIntoView()
        {
            var viewModel = DataContext as RouteEditorViewModel;
            if (viewModel == null)
            {
                return;
            }

            if (viewModel.SelectedRoute == null)
            {
                return;
            }
            RouteEditorGridView.ScrollIntoView(viewModel.SelectedRoute);
        }

        private void RefreshGridViewFilter()
        {
            // Active column filters are captured before the descriptors are cleared and applied
            // again afterwards. This way a new route filter or nav cycle leaves the user's column
            // filters in place.
            var currentColumnFilters = GetColumnFilters();
            RouteEditorGridView.FilterDescriptors.Clear();
            RouteEditorGridView.FilterDescriptors.Add(GetSelectedRouteFilter());
            ApplyColumnFilters(currentColumnFilters);
        }

        /// <summary>
        /// A column's current filter receives both operands from the captured descriptor whose
        /// column has the same UniqueName and is active. Columns with no match are left untouched.
        /// </summary>
        private void ApplyColumnFilters(List<IColumnFilterDescriptor> columnFilters)
        {
            if (columnFilters == null ||
                !columnFilters.Any())
            {
                return;
            }
            for (var i = 0; i < RouteEditorGridView.Columns.Count; i++)
            {
                var column = RouteEditorGridView.Columns[i];

                var filterDescriptor = columnFilters.FirstOrDefault(f => f.Column.UniqueName == column.UniqueName && f.IsActive);
                if (filterDescriptor != null)
                {
                    var currentFilter = column.ColumnFilterDescriptor;
                    // Notifications are suspended while the six properties are copied, so the grid
                    // sees one change rather than a refilter per property.
                    currentFilter.SuspendNotifications();

                    currentFilter.FieldFilter.Filter1.Operator = filterDescriptor.FieldFilter.Filter1.Operator;
                    currentFilter.FieldFilter.Filter1.Value = filterDescriptor.FieldFilter.Filter1.Value;
                    currentFilter.FieldFilter.Filter1.IsCaseSensitive = filterDescriptor.FieldFilter.Filter1.IsCaseSensitive;

                    currentFilter.FieldFilter.Filter2.Operator = filterDescriptor.FieldFilter.Filter2.Operator;
                    currentFilter.FieldFilter.Filter2.Value = filterDescriptor.FieldFilter.Filter2.Value;
                    currentFilter.FieldFilter.Filter2.IsCaseSensitive = filterDescriptor.FieldFilter.Filter2.IsCaseSensitive;

                    currentFilter.ResumeNotifications();
                }
            }
        }

        /// <summary>
        /// Collects only columns whose filter is active, so inactive filters are not carried over
        /// by RefreshGridViewFilter.
        /// </summary>
        private List<IColumnFilterDescriptor> GetColumnFilters()
        { 
            var columnFilters = new List<IColumnFilterDescriptor>();
            for (var i = 0; i < RouteEditorGridView.Columns.Count; i++)
            {
                var column = RouteEditorGridView.Columns[i];
                if (column.ColumnFilterDescriptor != null &&
                    column.ColumnFilterDescriptor.IsActive)
                {
                    columnFilters.Add(column.ColumnFilterDescriptor);
                }
            }
            return columnFilters;
        }

        private void InitializeRouteFilters()
        {
            // Replaces the collection instead of editing it. The setter is private and raises no
            // change notice.
            AvailableRouteFilterKeys = new ObservableCollection<string>(RouteFilterDescriptorFactory.
                CreateRouteFilterDescriptorKeys());
        }
        
        private IFilterDescriptor GetSelectedRouteFilter()
        {
            return RouteFilterDescriptorFactory.GetFilterDescriptor(SelectedRouteFilterKey, SelectedNavCycle);
        }
        /// <summary>
        /// Gives an empty string when no view model is attached, and null when the model has no
        /// selected nav cycle.
        /// </summary>
        public string SelectedNavCycle
        {
            get
            {
                var viewModel = DataContext as RouteEditorViewModel;
                return viewModel != null ? viewModel.SelectedNavCycle?.Name : string.Empty;
            }
        }

        public string SelectedRouteFilterKey
        {
            get { return _selectedRouteFilterKey; }
            set
            {
                // Setting the same key again does not refilter the grid.
                if (_selectedRouteFilterKey == value)
                {
                    return;
                }
                _selectedRouteFilterKey = value;
                RefreshGridViewFilter();
            }
        }

        public ObservableCollection<string> AvailableRouteFilterKeys { get; private set; }
        
        private void model_MapPropertiesChanged(object sender, MapPropertiesEventArgs e)
        {
            SetFirMapProvider(e);
        }
        #endregion

        private void CheckBox_CheckedChanged(object sender, RoutedEventArgs e)
        {
            var viewModel = DataContext as RouteEditorViewModel;
            if (viewModel == null)
            {
                return;
            }

            var checkBox = sender as CheckBox;
            if (checkBox == null)
            {
                return;
            }

            // IsChecked is a nullable bool and is passed on unchanged, so an indeterminate box
            // sends null.
            viewModel.SetMarkedForActionForAllFilteredRoutes(checkBox.IsChecked);
        }

        private void RadGridView_OnSelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            var viewModel = DataContext as RouteEditorViewModel;
            // Selection changes and left clicks both make the model re-evaluate which commands can
            // run.
            viewModel?.UpdateCanExecuteCommands();
        }

        private void RadGridView_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            var viewModel = DataContext as RouteEditorViewModel;
            viewModel?.UpdateCanExecuteCommands();
        }

        private void RadGridView_MouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Walks up from the clicked element to its row. Clicks outside any row are ignored.
            var row = (e.OriginalSource as FrameworkElement)?.ParentOfType<GridViewRow>();
            if (row == null)
            {
                return;
            }
            var item = (RouteListViewItem)row.Item;
            // A right click with Shift or Ctrl held adds the row to the selection. Without those
            // keys, the row replaces the selection, so any following action works on the row under
            // the cursor.
            if (Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift) || Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl))
            {
                RouteEditorGridView.SelectedItems.Add(item);
            }
            else
            {
                RouteEditorGridView.SelectedItems.Clear();
                RouteEditorGridView.SelectedItems.Add(item);
            }
        }

        private void RadGridView_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var viewModel = DataContext as RouteEditorViewModel;
            viewModel?.EditSelectedRoute();
        }

        #region Events handling
        #region UserControlEvents

        private void RouteEditorView_Loaded(object sender, RoutedEventArgs e)
        {
            RouteEditorGridView.Focus();
        }

        private void RouteEditorView_OnUnloaded(object sender, RoutedEventArgs e)
        {
            // Stores the current key under the same file name that GetLastUsedFilterName reads, so
            // the next view restores it.
            File.WriteAllText(LastUsedSettingsHelper.GetLastUsedFilterFileName(true), SelectedRouteFilterKey);
        }

        private string GetLastUsedFilterName()
        {
            return File.ReadAllText(LastUsedSettingsHelper.GetLastUsedFilterFileName(true));
        }

        private string GetLastUsedFilterKey(string lastUsedFilterName)
        {
            // Returns the saved name only if it is still one of the available keys.
            foreach (var filterKey in AvailableRouteFilterKeys)
            {
                if (filterKey == lastUsedFilterName)
                {
                    return filterKey;
                }
            }
            return GetFirstAvailableFilterKey();
        }

        private string GetFirstAvailableFilterKey()
        {
            return AvailableRouteFilterKeys.First();
        }
        
        private void RouteEditorView_OnPreviewKeyDown(object sender, KeyEventArgs e)
        {
            // The preview event catches Ctrl+H before child controls handle it. Because this is a
            // mask test, other modifiers held with Ctrl, such as Shift, still match.
            if (e.Key == Key.H &&
                (Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)
            {
                ShowSearchAndReplaceView();
            }
        } 
        #endregion

        #region Commands handling
        private void ShowSearchAndReplaceView()
        {
            var viewModel = DataContext as RouteEditorViewModel;
            if (viewModel == null)
            {
                return;
            }
            viewModel.ShowSearchAndReplaceView();
            // Clears the element recorded as logically focused inside searchReplaceView's focus
            // scope after the model shows the search panel.
            FocusManager.SetFocusedElement(searchReplaceView, null);
        }
        
        #endregion
        #region Filtered routes
        private void RefreshFilteredRoutes(RadGridView gridView)
        {
            // gridView.Items holds the rows as the grid shows them after filtering, so the model
            // receives the filtered set.
            var filteredRoutes = GetFilteredRoutes(gridView);
            var viewModel = gridView.DataContext as RouteEditorViewModel;
            if (viewModel != null)
            {
                viewModel.FilteredRoutes = filteredRoutes;
            }
        }

        private IEnumerable<RouteListViewItem> GetFilteredRoutes(RadGridView gridView)
        {
            if (gridView == null)
            {
                return new List<RouteListViewItem>();
            }
            // OfType is deferred, so the sequence reflects the grid's items whenever the model
            // enumerates it, not just when it was assigned.
            return gridView.Items.OfType<RouteListViewItem>();
        }
        #endregion

        private void RadGridView_DataLoaded(object sender, EventArgs e)
        {
            // Runs after each data load, so FilteredRoutes follows the grid's current contents.
            RefreshFilteredRoutes(RouteEditorGridView);
        }
        private void OverlayButton_Click(object sender, RoutedEventArgs e)
        {
            // Any state other than Collapsed, including Hidden, becomes Collapsed, and Collapsed
            // becomes Visible.
            Overlay.Visibility = Overlay.Visibility == Visibility.Collapsed
                ? Visibility.Visible
                : Visibility.Collapsed;
        }

        #endregion

        #region Route Line Visualization
        public ObservableCollection<FrameworkElement> RouteLines
        {
            get { return _routeLines; }
            set
            {
                // The collection is always replaced whole, and the notice tells bindings to pick
                // up the new instance.
                _routeLines = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Add route on map
        /// </summary>
        /// <param name="route">route item</param>
        private void DrawRouteLines(RouteListViewItem route)
        {
            // A null route draws nothing, which leaves the map empty as set by
            // AfterSelectedRouteChanged.
            if (route != null)
            {
                /* Need to wrap everything into ui thread*/
                DispatcherHelper.UIDispatcher.Invoke(() =>
                {
                    // Invoke is synchronous, so RouteLines holds the new elements before
                    // AfterSelectedRouteChanged goes on to compute the view.
                    RouteLines = new ObservableCollection<FrameworkElement>(UpdateRouteLines(route));
                });
            }
        }

        private void AfterSelectedRouteChanged(RouteListViewItem route)
        {
            // Clearing first means a null route, or one that fails to parse, leaves no lines from
            // the previous selection.
            RouteLines = new ObservableCollection<FrameworkElement>();
            DrawRouteLines(route);
            // The 0.01 by 0.01 size is the fallback extent GetBestView uses when the labels give
            // an empty rectangle.
            Telerik.Windows.Controls.Map.LocationRect view = GetBestView(new System.Windows.Size(0.01, 0.01), RouteLines);
            routesMap.SetView(view);
        }

        private IEnumerable<FrameworkElement> UpdateRouteLines(RouteListViewItem route)
        {
            var routeLines = new List<FrameworkElement>();
            if (route == null)
            {
                return routeLines;
            }
            // The user passed to the parser comes from the view model and is null when none is
            // attached.
            ATCRouteParserResult parseResult = RouteEditorATCRouteParser.ParseRoute(GetUser(), route);
            if (!parseResult.IsSuccess)
            {
                // A route that fails to parse is flagged invalid. A successful parse does not set
                // it back to valid.
                route.IsValid = false;
                return routeLines;
            }

            if (parseResult?.ResolvedAtcRoute?.Route == null ||
                !parseResult.ResolvedAtcRoute.Route.Any())
            {
                return routeLines;
            }

            ResolvedATCRoutePoint previousRoutePoint = null;
            // Each point after the first adds a label at the previous point and a line from the
            // previous point to this one. For points A, B and C the order is label A, line A–B,
            // label B, line B–C, and then the final label C.
            foreach (ResolvedATCRoutePoint resolvedATCRoutePoint in parseResult.ResolvedAtcRoute.Route)
            {
                if (previousRoutePoint != null)
                {
                    Telerik.Windows.Controls.Map.MapPolyline line =
                        new Telerik.Windows.Controls.Map.MapPolyline()
                        {
                            FlowDirection = FlowDirection.LeftToRight,
                            Points = new Telerik.Windows.Controls.Map.LocationCollection()
                        };

                    line.StrokeThickness = 1.0;
                    line.Stroke = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Blue);
                    Location startFromLocation = new Telerik.Windows.Controls.Map.Location()
                    {
                        Longitude = previousRoutePoint.Lon,
                        Latitude = previousRoutePoint.Lat
                    };
                    line.Points.Add(startFromLocation);

                    TextBlock routeNameTextBlock = new TextBlock()
                    {
                        Text = previousRoutePoint.Identifier
                    };
                    // Only labels get a MapLayer location here, and GetBestView fits the view to
                    // these positions.
                    Telerik.Windows.Controls.Map.MapLayer.SetLocation(routeNameTextBlock, startFromLocation);
                    routeLines.Add(routeNameTextBlock);

                    Location locationTo = new Telerik.Windows.Controls.Map.Location()
                    {
                        Longitude = resolvedATCRoutePoint.Lon,
                        Latitude = resolvedATCRoutePoint.Lat
                    };

                    line.Points.Add(locationTo);

                    routeLines.Add(line);
                }
                previousRoutePoint = resolvedATCRoutePoint;
            }

            // The loop labels only the start of each segment, so the last point gets its own
            // label. A one-point route therefore draws no line but still shows one label.
            ResolvedATCRoutePoint lastRoutePoint = parseResult.ResolvedAtcRoute.Route.Last();
            TextBlock lastRouteNameTextBlock = new TextBlock()
            {
                Text = lastRoutePoint.Identifier
            };
            Location lastRouteLocation = new Telerik.Windows.Controls.Map.Location()
            {
                Longitude = lastRoutePoint.Lon,
                Latitude = lastRoutePoint.Lat
            };
            Telerik.Windows.Controls.Map.MapLayer.SetLocation(lastRouteNameTextBlock, lastRouteLocation);
            routeLines.Add(lastRouteNameTextBlock);

            return routeLines;
        }

        private IUser GetUser()
        {
            var viewModel = DataContext as RouteEditorViewModel;
            return viewModel?.User;
        }

        /// <summary>
        /// this Method computes the best LocationRect. 
        /// </summary>
        /// <param name="defaultSize">the buffer, used  around the route</param>
        /// <param name="itemCollection">Points on the route</param>
        /// <returns></returns> 
        protected Telerik.Windows.Controls.Map.LocationRect GetBestView(System.Windows.Size defaultSize,
            IEnumerable<FrameworkElement> itemCollection)
        {
            // Stays an empty rectangle when no item has a location, for example when RouteLines is
            // empty.
            Telerik.Windows.Controls.Map.LocationRect bestView = new Telerik.Windows.Controls.Map.LocationRect();
            Telerik.Windows.Controls.Map.Location maxLocation = Telerik.Windows.Controls.Map.Location.Empty;
            Telerik.Windows.Controls.Map.Location minLocation = Telerik.Windows.Controls.Map.Location.Empty;
            // Tracks the largest and smallest latitude and longitude separately. An empty bound
            // simply takes the item's location, and once a bound is set, items without a location
            // are skipped.
            foreach (FrameworkElement item in itemCollection)
            {
                Telerik.Windows.Controls.Map.Location temp =
                    Telerik.Windows.Controls.Map.MapLayer.GetLocation(item);

                if (maxLocation.IsEmpty)
                {
                    maxLocation = temp;
                }
                else
                {
                    if (!temp.IsEmpty)
                    {
                        // Location is a struct, so these assignments change only the local copy
                        // held in maxLocation.
                        maxLocation.Latitude = Math.Max(maxLocation.Latitude,
                            temp.Latitude);
                        maxLocation.Longitude = Math.Max(maxLocation.Longitude,
                            temp.Longitude);
                    }
                }

                if (minLocation.IsEmpty)
                {
                    minLocation = temp;
                }
                else
                {
                    if (!temp.IsEmpty)
                    {
                        minLocation.Latitude = Math.Min(minLocation.Latitude,
                            temp.Latitude);
                        minLocation.Longitude = Math.Min(minLocation.Longitude,
                            temp.Longitude);
                    }
                }
            }

            if (!maxLocation.IsEmpty && !minLocation.IsEmpty)
            {
                // The north-west corner takes the largest latitude and smallest longitude found,
                // the south-east corner the opposite.
                bestView = new Telerik.Windows.Controls.Map.LocationRect(
                    new Telerik.Windows.Controls.Map.Location(maxLocation.Latitude, minLocation.Longitude),
                    new Telerik.Windows.Controls.Map.Location(minLocation.Latitude, maxLocation.Longitude));

                // If Telerik reports the rectangle as empty, it is rebuilt around its north-west
                // corner using the buffer. For a corner at (50, 10) with size 0.01, the new
                // corners are (50.005, 9.995) and (49.995, 10.005).
                if (bestView.IsEmpty)
                {
                    bestView = new Telerik.Windows.Controls.Map.LocationRect(
                        new Telerik.Windows.Controls.Map.Location(bestView.North + defaultSize.Height / 2, bestView.West - defaultSize.Width / 2),
                        new Telerik.Windows.Controls.Map.Location(bestView.North - defaultSize.Height / 2, bestView.West + defaultSize.Width / 2)
                        );
                }
            }

            return bestView;
        }

        #endregion

        [NotifyPropertyChangedInvocator]
        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            // CallerMemberName fills in the calling property's name, for example "RouteLines" when
            // called from its setter.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
