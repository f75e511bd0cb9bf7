/*
 * Code-behind for a Telerik RadGridView of routes bound to a SpecificRouteTypeModel. It subscribes
 * to the model's events whenever the DataContext changes, opens child windows and a popup from
 * buttons, and maps arrow and plus/minus keys to showing or hiding row details. Group, filter and
 * sort descriptors are copied into three lists when a new model arrives and whenever the user
 * filters, sorts or groups. They are put back on the grid each time the model raises
 * PropertyChanged for AvailableRoutes. Grouping on a column is rewritten into a GroupDescriptor
 * that can carry a route count and the shortest RouteDistance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;
using Telerik.Windows.Data;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIUtilities.TelerikExtensions;

namespace SelnoTix.FlightPlanning.View
{
    public partial class RouteViewGrid
    {
        /// <summary>
        /// Snapshots taken by SaveGridDescriptors. Each stays null until the first snapshot, and
        /// while it is null context_PropertyChanged leaves that part of the grid unchanged.
        /// </summary>
        private List<IGroupDescriptor> groupDescriptors;
        private List<IFilterDescriptor> filterDescriptors;
        private List<ISortDescriptor> sortDescriptors;

        /// <summary>
        /// ResetColumns_Click calls this to put the columns back to their default state; it is
        /// assigned from outside this class.
        /// </summary>
        public RadGridViewSettings RadGridViewSettings { get; set; }

        public RouteViewGrid()
        {
            InitializeComponent();
            // Removing before adding keeps the handler attached only once, even if this line runs
            // again.
            DataContextChanged -= RouteViewGrid_DataContextChanged;
            DataContextChanged += RouteViewGrid_DataContextChanged;
            Resources.Add("routeSelectedIcon", BitmapLoader.Instance.LoadImageSource("airportOfEntry.png", ImageCategory.Airport));
        }

        private void RouteViewGrid_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Handlers are detached from the previous model so it no longer drives this view once
            // it has been replaced.
            var oldContext = e.OldValue as SpecificRouteTypeModel;
            if (oldContext != null)
            {
                oldContext.SaveRouteRequestReceived -= context_SaveRouteRequestReceived;
                oldContext.SelectedRouteTypesChanged -= context_SelectedRouteTypesChanged;
                oldContext.PropertyChanged -= context_PropertyChanged;
            }
            var context = DataContext as SpecificRouteTypeModel;
            if (context != null)
            {
                // The snapshot is taken before subscribing, so a later AvailableRoutes change on
                // the new model restores the grouping, filtering and sorting the grid has at this
                // moment.
                SaveGridDescriptors();
                context.SaveRouteRequestReceived -= context_SaveRouteRequestReceived;
                context.SaveRouteRequestReceived += context_SaveRouteRequestReceived;
                context.SelectedRouteTypesChanged -= context_SelectedRouteTypesChanged;
                context.SelectedRouteTypesChanged += context_SelectedRouteTypesChanged;
                context.PropertyChanged -= context_PropertyChanged;
                context.PropertyChanged += context_PropertyChanged;
            }
        }

        private void context_SaveRouteRequestReceived(object sender, EventArgs e)
        {
            // Raised by the model; the view answers by opening the save dialog and moving keyboard
            // focus to the variant box.
            saveRouteWindow.WindowState = Microsoft.Windows.Controls.WindowState.Open;
            VariantTextBox.Focus();
        }

        private void context_SelectedRouteTypesChanged(object sender, EventArgs e)
        {
            // Any exception thrown by Focus is caught and discarded.
            try
            {
                RouteRadGridView.Focus(); //put the focus back to the RouteRadgridView, when the radgridview is empty and a new route added, the view will reload, purpose is to set the focus back to the grid.
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Builds the aggregates for a group header. Only a column whose Name matches
        /// sourceColumn's gets a route count and the minimum RouteDistance; any other column gets
        /// an empty list.
        /// </summary>
        private IEnumerable<AggregateFunction> CreateAggregateFunctions(GridViewColumn column)
        {
            List<AggregateFunction> functions = new List<AggregateFunction>();
            if (sourceColumn.Name == column.Name)
            {
                functions.Add(new CountFunction() {Caption = "Number of routes: "});
                functions.Add(new MinFunction() {SourceField = "RouteDistance", Caption = "Shortest route: "});
            }
            return functions;
        }

        private void ColumnVisibility_Click(object sender, RoutedEventArgs e)
        {
            ColumnVisibilityChildWindow.WindowState = Microsoft.Windows.Controls.WindowState.Open;
        }

        private void SelectSIDSTAR_Click(object sender, RoutedEventArgs e)
        {
            airportProcedureSelectorWindow.WindowState = Microsoft.Windows.Controls.WindowState.Open;
        }

        private void OKButton_Click(object sender, RoutedEventArgs e)
        {
            saveRouteWindow.WindowState = Microsoft.Windows.Controls.WindowState.Closed;
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            saveRouteWindow.WindowState = Microsoft.Windows.Controls.WindowState.Closed;
        }

        private void ResetColumns_Click(object sender, RoutedEventArgs e)
        {
            RadGridViewSettings.ResetToDefaultState();
        }

        private void RouteRadGridView_OnMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var context = DataContext as SpecificRouteTypeModel;
            if (context == null)
            {
                return;
            }

            // Hands the grid's current SelectedRoute to the model's SelectRoute.
            context.SelectRoute(context.SelectedRoute);
        }

        private void Close_Popup(object sender, RoutedEventArgs e)
        {
            RouteOptionsPopUp.IsOpen = false;
        }

        private void OptionImage_MouseEnter(object sender, MouseEventArgs e)
        {
            RouteOptionsPopUp.IsOpen = true;
        }

        /*
         * Open and close details by arrow left/right key.
         */

        private void RouteRadGridView_OnKeyDown(object sender, KeyEventArgs e)
        {
            // Right shows the selected row's details and Left hides them; other keys pass through
            // unhandled.
            if (e.Key == Key.Right || e.Key == Key.Left)
            {
                var selectedItem = RouteRadGridView.SelectedItem;
                if (selectedItem == null)
                {
                    return;
                }

                // ContainerFromItem yields null when the item has no generated row container, and
                // then the key is left unhandled.
                var selectedGridRow = RouteRadGridView.ItemContainerGenerator.ContainerFromItem(selectedItem) as GridViewRow;
                if (selectedGridRow == null)
                {
                    return;
                }

                if (e.Key == Key.Right)
                {
                    selectedGridRow.DetailsVisibility = Visibility.Visible;
                }

                if (e.Key == Key.Left)
                {
                    selectedGridRow.DetailsVisibility = Visibility.Collapsed;
                }
                // Marking the key handled stops further routing of this key event.
                e.Handled = true;
            }
        }

        private void RouteViewGrid_OnKeyDown(object sender, KeyEventArgs e)
        {
            // Same Right/Left details handling as RouteRadGridView_OnKeyDown.
            if (e.Key == Key.Right || e.Key == Key.Left)
            {
                var selectedItem = RouteRadGridView.SelectedItem;
                if (selectedItem == null)
                {
                    return;
                }

                var selectedGridRow = RouteRadGridView.ItemContainerGenerator.ContainerFromItem(selectedItem) as GridViewRow;
                if (selectedGridRow == null)
                {
                    return;
                }

                if (e.Key == Key.Right)
                {
                    selectedGridRow.DetailsVisibility = Visibility.Visible;
                }

                if (e.Key == Key.Left)
                {
                    selectedGridRow.DetailsVisibility = Visibility.Collapsed;
                }
                e.Handled = true;
            }
        }

        private void ContentElement_OnKeyDown(object sender, KeyEventArgs e)
        {
            // Same Right/Left details handling as RouteRadGridView_OnKeyDown.
            if (e.Key == Key.Right || e.Key == Key.Left)
            {
                var selectedItem = RouteRadGridView.SelectedItem;
                if (selectedItem == null)
                {
                    return;
                }

                var selectedGridRow = RouteRadGridView.ItemContainerGenerator.ContainerFromItem(selectedItem) as GridViewRow;
                if (selectedGridRow == null)
                {
                    return;
                }

                if (e.Key == Key.Right)
                {
                    selectedGridRow.DetailsVisibility = Visibility.Visible;
                }

                if (e.Key == Key.Left)
                {
                    selectedGridRow.DetailsVisibility = Visibility.Collapsed;
                }
                e.Handled = true;
            }
        }

        /*
         * Expand rows:  ctrl + numpad +   /  ctrl + OemPlus(shift + =)
         * Collapse rows: ctrl + numpad -  /  ctrl + OemMinus(-)
         */
        private void RouteViewGrid_OnPreviewKeyDown(object sender, KeyEventArgs e)
        {
            // Main keyboard and numpad plus/minus are both accepted. With Ctrl held they act on
            // every row, and without Ctrl only on the selected row. The key is not marked handled,
            // so it continues on to later handlers.
            var view = sender as RouteViewGrid;
            if (view == null)
            {
                return;
            }

            RadGridView grid = view.RouteRadGridView;
            if (grid == null)
            {
                return;
            }

            if (e.Key == Key.Add || e.Key == Key.OemPlus || e.Key == Key.Subtract || e.Key == Key.OemMinus)
            {
                if (e.Key == Key.Add || e.Key == Key.OemPlus)
                {
                    // Example: Ctrl+OemPlus shows details on all present rows, while OemPlus alone
                    // shows them only for the selected row.
                    if ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)
                    {
                        ToggleRowDetailsVisibilityForAllRows(grid, Visibility.Visible);
                    }
                    else
                    {
                        ToggleRowDetailsVisibilityForSelectedItem(grid, Visibility.Visible);
                    }
                }

                if (e.Key == Key.Subtract || e.Key == Key.OemMinus)
                {
                    if ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)
                    {
                        ToggleRowDetailsVisibilityForAllRows(grid, Visibility.Collapsed);
                    }
                    else
                    {
                        ToggleRowDetailsVisibilityForSelectedItem(grid, Visibility.Collapsed);
                    }
                }
            }
        }

        private void ToggleRowDetailsVisibilityForSelectedItem(RadGridView grid, Visibility visibility)
        {
            if (grid == null)
            {
                return;
            }
            // When no row exists for the selected item, GetRowForItem gives null and the call ends
            // without changes.
            var row = grid.GetRowForItem(grid.SelectedItem);
            if (row == null)
            {
                return;
            }
            row.DetailsVisibility = visibility;
        }

        private void ToggleRowDetailsVisibilityForAllRows(RadGridView grid, Visibility visibility)
        {
            // Walks the GridViewRow elements present in the grid's visual tree and skips the
            // new-item row, so its details are never toggled.
            foreach (var row in grid.ChildrenOfType<GridViewRow>())
            {
                if (row is GridViewNewRow)
                {
                    continue;
                }

                if (row != null)
                {
                    row.DetailsVisibility = visibility;
                }
            }
        }

        private void SaveGridDescriptors()
        {
            // ToList copies each collection into a new list. Later changes to the grid's
            // collections, including the Clear in context_PropertyChanged, therefore do not empty
            // the snapshot.
            groupDescriptors = RouteRadGridView.GroupDescriptors.ToList();
            filterDescriptors = RouteRadGridView.FilterDescriptors.ToList();
            sortDescriptors = RouteRadGridView.SortDescriptors.ToList();
        }

        /*When the Availablauty tab is evoked, the model will take action to update the availablauty of the routes.
        // In order to reset the view back to its original status in terms of the level of details expended and 
        // the status of the grouping, filtering and sorting,
        // the list of DataroupDescriptors, FilterDescriptors, and SortDescriptors are sotred and restored here.
        // The restoration is evoked when the AvailableRoutes property of the model notifies change.
        */
        private void context_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Each non-null snapshot replaces the grid's collection: the collection is cleared,
            // then the saved descriptors are re-added in their saved order.
            if (e.PropertyName == "AvailableRoutes")
            { 
                if (groupDescriptors != null)
                {
                    RouteRadGridView.GroupDescriptors.Clear();
                    foreach (var group in groupDescriptors)
                    {
                        RouteRadGridView.GroupDescriptors.Add(group);
                    }
                }
                if (filterDescriptors != null)
                {
                    RouteRadGridView.FilterDescriptors.Clear();
                    foreach (var filter in filterDescriptors)
                    {
                        RouteRadGridView.FilterDescriptors.Add(filter);
                    }
                }

                if (sortDescriptors != null)
                {
                    RouteRadGridView.SortDescriptors.Clear();
                    foreach (var sort in sortDescriptors)
                    {
                        RouteRadGridView.SortDescriptors.Add(sort);
                    }
                }
            }
        }

        private void RouteRadGridView_Filtered(object sender, GridViewFilteredEventArgs e)
        {
            // Keeps the snapshot in step with the user's latest filter, so that filter is restored
            // on the next AvailableRoutes change.
            SaveGridDescriptors();
        }
        
        private void RouteRadGridView_Sorted(object sender, GridViewSortedEventArgs e)
        {
            // Keeps the snapshot in step with the user's latest sort, so that sort is restored on
            // the next AvailableRoutes change.
            SaveGridDescriptors();
        }

        private void RouteRadGridView_Grouping(object sender, GridViewGroupingEventArgs e)
        {
            // Placing a column group is intercepted. A GroupDescriptor with the column's binding
            // path, its header and the aggregates is added in its place, and the original request
            // is cancelled.
            if (e.Action == GroupingEventAction.Place)
            {
                var gridviewColumnGroupDescriptor = e.GroupDescriptor as ColumnGroupDescriptor;
                if (gridviewColumnGroupDescriptor != null)
                {
                    var groupDescriptor = new GroupDescriptor();
                    groupDescriptor.AggregateFunctions.AddRange(CreateAggregateFunctions(gridviewColumnGroupDescriptor.Column));
                    groupDescriptor.Member = ((GridViewDataColumn)gridviewColumnGroupDescriptor.Column).DataMemberBinding.Path.Path;
                    groupDescriptor.DisplayContent = ((GridViewDataColumn)gridviewColumnGroupDescriptor.Column).Header;
                    RouteRadGridView.GroupDescriptors.Add(groupDescriptor);
                    e.Cancel = true;
                    // The snapshot is taken after the new descriptor is on the grid, so it
                    // includes that descriptor.
                    SaveGridDescriptors();
                }
            }
            else if (groupDescriptors != null && (e.Action == GroupingEventAction.Remove || e.Action == GroupingEventAction.Move))
            {
                // Remove and Move edit the saved list directly. For Move, the descriptor is
                // reinserted at e.Index capped at the list length. With three saved groups, moving
                // one to index 5 first removes it, leaving 2, and then inserts it at index 2,
                // which is the end.
                groupDescriptors.Remove(e.GroupDescriptor);
                if (e.Action == GroupingEventAction.Move)
                {
                    groupDescriptors.Insert(Math.Min(e.Index, groupDescriptors.Count), e.GroupDescriptor);
                }
            }
        }
    }
}
