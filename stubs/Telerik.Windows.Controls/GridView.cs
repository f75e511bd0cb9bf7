// Stand-in for Telerik UI for WPF's grid (RadGridView), a commercial library that can't be had here:
// the members that the suite uses. The grid is a WPF DataGrid; its Telerik columns are DataGrid
// columns, and its sort descriptors sort the grid's items.
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Data;

namespace Telerik.Windows.Controls
{
    /// <summary>
    /// Imitates the parts of RadGridView that the suite needs, on top of the WPF DataGrid. Any
    /// change to the Telerik column list clears the DataGrid's columns and copies them all in
    /// again. Any change to SortDescriptors rebuilds the items' sort descriptions: column
    /// descriptors come first and each of their columns is numbered by its place, then member
    /// descriptors follow. A selection change that OnSelectionChanging cancels puts back the first
    /// deselected item.
    /// </summary>
    public struct GridViewLength
    {
        public GridViewLength(double value)
        {
            Value = value;
        }

        public double Value { get; }
    }

    public partial class GridViewColumn : DataGridTemplateColumn
    {
        public string UniqueName { get; set; }

        public new GridViewLength Width
        {
            get { return new GridViewLength(base.Width.Value); }
            set { base.Width = new DataGridLength(value.Value); }
        }

        public bool IsVisible
        {
            get { return Visibility == Visibility.Visible; }
            set { Visibility = value ? Visibility.Visible : Visibility.Collapsed; }
        }

        /// <summary>
        /// Place of the column among the grid's sort descriptors, -1 when it does not sort.
        /// </summary>
        public int SortingIndex { get; internal set; } = -1;
    }

    public partial class GridViewDataColumn : GridViewColumn
    {
    }

    public class SelectionChangingEventArgs : CancelEventArgs
    {
    }

    public partial class RadGridView : DataGrid
    {
        private bool _reverting;

        public RadGridView()
        {
            Columns = new ObservableCollection<GridViewColumn>();
            Columns.CollectionChanged += (s, e) => SyncColumns();
            SortDescriptors = new SortDescriptorCollection();
            SortDescriptors.CollectionChanged += (s, e) => ApplySort();
            HookEditing();
        }

        public new ObservableCollection<GridViewColumn> Columns { get; }

        public SortDescriptorCollection SortDescriptors { get; private set; }

        public bool CanUserSelect { get; set; } = true;

        /// <summary>
        /// Raised when a row is double-clicked; a handler that sets Handled keeps the row from editing.
        /// </summary>
        public event System.EventHandler<RowEventArgs> RowActivated;

        protected override void OnMouseDoubleClick(System.Windows.Input.MouseButtonEventArgs e)
        {
            var row = ItemContainerGenerator.ContainerFromItem(SelectedItem) as DataGridRow;
            if (row != null && RowActivated != null)
            {
                var args = new RowEventArgs(row);
                RowActivated(this, args);
                if (args.Handled)
                {
                    CancelEdit();
                    e.Handled = true;
                    return;
                }
            }
            base.OnMouseDoubleClick(e);
        }

        protected virtual void OnSelectionChanging(SelectionChangingEventArgs args)
        {
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            if (_reverting)
            {
                return;
            }
            var args = new SelectionChangingEventArgs();
            OnSelectionChanging(args);
            if (args.Cancel)
            {
                _reverting = true;
                SelectedItem = e.RemovedItems.Count > 0 ? e.RemovedItems[0] : null;
                _reverting = false;
                return;
            }
            base.OnSelectionChanged(e);
            RaiseSelectionChange(e);
        }

        private void SyncColumns()
        {
            base.Columns.Clear();
            foreach (var column in Columns)
            {
                base.Columns.Add(column);
            }
        }

        private void ApplySort()
        {
            foreach (var column in Columns)
            {
                column.SortingIndex = -1;
            }
            Items.SortDescriptions.Clear();
            int index = 0;
            foreach (var descriptor in SortDescriptors.OfType<ColumnSortDescriptor>())
            {
                descriptor.Column.SortingIndex = index++;
                descriptor.Column.SortDirection = descriptor.SortDirection;
                Items.SortDescriptions.Add(new SortDescription(descriptor.Column.SortMemberPath ?? descriptor.Column.UniqueName, descriptor.SortDirection));
            }
            foreach (var descriptor in SortDescriptors.OfType<SortDescriptor>())
            {
                Items.SortDescriptions.Add(new SortDescription(descriptor.Member, descriptor.SortDirection));
            }
        }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    public class GridViewRow : GridViewRowItem
    {
    }

    public class RowEventArgs : RoutedEventArgs
    {
        public RowEventArgs(DataGridRow row)
        {
            Row = row;
        }

        public DataGridRow Row { get; }
    }

    public class DetailsPresenter : System.Windows.Controls.Primitives.DataGridDetailsPresenter
    {
    }

    public class ColumnSortDescriptor : ISortDescriptor
    {
        public GridViewColumn Column { get; set; }

        public ListSortDirection SortDirection { get; set; }
    }
}

namespace Telerik.Windows.Data
{
    public interface ISortDescriptor
    {
        ListSortDirection SortDirection { get; }
    }

    /// <summary>Sorts by a property (a column of the rows) by name.</summary>
    public class SortDescriptor : ISortDescriptor
    {
        public string Member { get; set; }

        public ListSortDirection SortDirection { get; set; }
    }

    public class SortDescriptorCollection : ObservableCollection<ISortDescriptor>
    {
    }
}
