// Stand-in for more of Telerik UI for WPF (commercial, can't be had here): what 112's flight planning
// views use. The map's polygon, zoom range and zoom event; the tab control's selection event; the grid's
// current cell, row details event, grouping (its group descriptors group the grid's items by their
// member) with aggregate functions, and its filter/sort/grouping notifications; the chart, which draws
// its content into an image; and a document image. Each is a plain subclass of the nearest WPF class.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Telerik.Windows.Controls.GridView;
using Telerik.Windows.Controls.Map;
using Telerik.Windows.Data;

namespace Telerik.Windows.Controls.Map
{
    /// <summary>The zoom levels from Min to Max at which a map item shows.</summary>
    public struct ZoomRange
    {
        public ZoomRange(double min, double max)
        {
            Min = min;
            Max = max;
        }

        public double Min { get; set; }

        public double Max { get; set; }
    }

    /// <summary>A closed area through its points.</summary>
    public class MapPolygon : Control
    {
        public LocationCollection Points { get; set; }

        public Brush Fill { get; set; }

        public Brush Stroke { get; set; }

        public double StrokeThickness { get; set; }
    }

    public partial struct LocationRect
    {
        public static bool operator ==(LocationRect a, LocationRect b) =>
            a.North == b.North && a.South == b.South && a.West == b.West && a.East == b.East;

        public static bool operator !=(LocationRect a, LocationRect b) => !(a == b);

        public override bool Equals(object obj) => obj is LocationRect other && this == other;

        public override int GetHashCode() => North.GetHashCode() ^ South.GetHashCode() ^ West.GetHashCode() ^ East.GetHashCode();
    }
}

namespace Telerik.Windows.Controls
{
    /// <summary>How a RadWindow was closed: the dialog's result.</summary>
    public class WindowClosedEventArgs : EventArgs
    {
        public bool? DialogResult { get; set; }

        /// <summary>The text a prompt took; null when it was cancelled.</summary>
        public string PromptResult { get; set; }
    }

    public partial class RadMap : IDisposable
    {
        /// <summary>Raised when SetView changes the area the map shows.</summary>
        public event EventHandler ZoomChanged;

        /// <summary>Lets go of the providers and layers.</summary>
        public void Dispose()
        {
            Providers.Clear();
            Items.Clear();
        }
    }

    public delegate void RadSelectionChangedEventHandler(object sender, RadSelectionChangedEventArgs e);

    public class RadSelectionChangedEventArgs : SelectionChangedEventArgs
    {
        public RadSelectionChangedEventArgs(RoutedEvent id, IList removedItems, IList addedItems)
            : base(id, removedItems, addedItems)
        {
        }
    }

    public partial class RadTabControl
    {
        /// <summary>The selection change, with Telerik's event arguments.</summary>
        public new event RadSelectionChangedEventHandler SelectionChanged;

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            SelectionChanged?.Invoke(this, new RadSelectionChangedEventArgs(e.RoutedEvent, e.RemovedItems, e.AddedItems));
        }
    }

    public static class ChildOfTypeExtensions
    {
        /// <summary>The first descendant of the element in the visual tree that is a T, or null.</summary>
        public static T FindChildByType<T>(this DependencyObject element) where T : DependencyObject =>
            element == null ? null : element.ChildrenOfType<T>().FirstOrDefault();
    }

    public partial class GridViewColumn
    {
        /// <summary>The column's name, as x:Name gives it.</summary>
        public string Name { get; set; }
    }

    public partial class GridViewDataColumn
    {
        /// <summary>The binding of the column's cells to their item's member.</summary>
        public Binding DataMemberBinding { get; set; }
    }

    public partial class RadGridView
    {
        private GroupDescriptorCollection _groupDescriptors;


        public new event EventHandler<GridViewRowDetailsEventArgs> RowDetailsVisibilityChanged;

        public event EventHandler<GridViewFilteredEventArgs> Filtered;

        public event EventHandler<GridViewSortedEventArgs> Sorted;

        public event EventHandler<GridViewGroupingEventArgs> Grouping;

        /// <summary>The current cell: its column and the row it stands in.</summary>
        public new GridViewCell CurrentCell
        {
            get
            {
                DataGridCellInfo info = base.CurrentCell;
                if (!info.IsValid)
                    return null;
                return new GridViewCell { Column = info.Column as GridViewColumn, ParentRow = GetRowForItem(info.Item) };
            }
        }

        /// <summary>The groups of the grid's items, each by its member; the grouping is announced first and may be cancelled.</summary>
        public GroupDescriptorCollection GroupDescriptors
        {
            get
            {
                if (_groupDescriptors == null)
                {
                    _groupDescriptors = new GroupDescriptorCollection();
                    _groupDescriptors.CollectionChanged += (s, e) => ApplyGrouping();
                }
                return _groupDescriptors;
            }
        }

        /// <summary>The row of the item, when the grid has made one.</summary>
        public GridViewRow GetRowForItem(object item) => ItemContainerGenerator.ContainerFromItem(item) as GridViewRow;

        /// <summary>Groups the items by the descriptor unless a Grouping handler cancels it.</summary>
        public void GroupBy(IGroupDescriptor descriptor)
        {
            var args = new GridViewGroupingEventArgs(GroupingEventAction.Place, descriptor);
            Grouping?.Invoke(this, args);
            if (!args.Cancel)
                GroupDescriptors.Add(descriptor);
        }

        protected override void OnRowDetailsVisibilityChanged(DataGridRowDetailsEventArgs e)
        {
            base.OnRowDetailsVisibilityChanged(e);
            RowDetailsVisibilityChanged?.Invoke(this, new GridViewRowDetailsEventArgs(e.Row.DetailsVisibility, e.DetailsElement));
        }

        protected override void OnSorting(DataGridSortingEventArgs eventArgs)
        {
            base.OnSorting(eventArgs);
            Sorted?.Invoke(this, new GridViewSortedEventArgs());
        }

        /// <summary>Tells the Filtered handlers that the grid's filters changed.</summary>
        public void OnFiltered() => Filtered?.Invoke(this, new GridViewFilteredEventArgs());

        private void ApplyGrouping()
        {
            Items.GroupDescriptions.Clear();
            foreach (var descriptor in GroupDescriptors)
            {
                string member = descriptor is GroupDescriptor group ? group.Member
                    : ((descriptor as ColumnGroupDescriptor)?.Column as GridViewDataColumn)?.DataMemberBinding?.Path?.Path;
                if (member != null)
                    Items.GroupDescriptions.Add(new PropertyGroupDescription(member));
            }
        }
    }

    /// <summary>A chart, drawn as its WPF content.</summary>
    public class RadChart : ContentControl
    {
        /// <summary>Renders the chart at its size and writes it with the encoder.</summary>
        public void ExportToImage(Stream stream, double dpiX, double dpiY, BitmapEncoder encoder)
        {
            double width = ActualWidth > 0 ? ActualWidth : DesiredSize.Width;
            double height = ActualHeight > 0 ? ActualHeight : DesiredSize.Height;
            var bitmap = new RenderTargetBitmap((int)Math.Max(1, width * dpiX / 96), (int)Math.Max(1, height * dpiY / 96), dpiX, dpiY, PixelFormats.Pbgra32);
            bitmap.Render(this);
            encoder.Frames.Add(BitmapFrame.Create(bitmap));
            encoder.Save(stream);
        }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    public partial class GridViewCell
    {
        /// <summary>The row the cell stands in.</summary>
        public GridViewRowItem ParentRow { get; set; }
    }

    /// <summary>The row a grid shows for a new item.</summary>
    public class GridViewNewRow : GridViewRow
    {
    }

    public class GridViewRowDetailsEventArgs : EventArgs
    {
        public GridViewRowDetailsEventArgs(Visibility? visibility, FrameworkElement detailsElement)
        {
            Visibility = visibility;
            DetailsElement = detailsElement;
        }

        public Visibility? Visibility { get; }

        public FrameworkElement DetailsElement { get; }
    }

    public class GridViewFilteredEventArgs : EventArgs
    {
    }

    public class GridViewSortedEventArgs : EventArgs
    {
    }

    public enum GroupingEventAction
    {
        Place,
        Move,
        Remove,
        Sort
    }

    public class GridViewGroupingEventArgs : EventArgs
    {
        public GridViewGroupingEventArgs(GroupingEventAction action, IGroupDescriptor groupDescriptor)
        {
            Action = action;
            GroupDescriptor = groupDescriptor;
        }

        public GroupingEventAction Action { get; }

        public IGroupDescriptor GroupDescriptor { get; }

        /// <summary>The place in the grid's groups that the descriptor takes.</summary>
        public int Index { get; set; }

        public bool Cancel { get; set; }
    }

    /// <summary>A grouping by a grid column.</summary>
    public class ColumnGroupDescriptor : IGroupDescriptor
    {
        public GridViewColumn Column { get; set; }
    }
}

namespace Telerik.Windows.Data
{
    public interface IGroupDescriptor
    {
    }

    public class GroupDescriptorCollection : ObservableCollection<IGroupDescriptor>
    {
    }

    /// <summary>A grouping by an item member, with the aggregates its group header shows.</summary>
    public class GroupDescriptor : IGroupDescriptor
    {
        public string Member { get; set; }

        public object DisplayContent { get; set; }

        public AggregateFunctionCollection AggregateFunctions { get; } = new AggregateFunctionCollection();
    }

    public class AggregateFunctionCollection : Collection<AggregateFunction>
    {
        public void AddRange(IEnumerable<AggregateFunction> functions)
        {
            foreach (var function in functions)
                Add(function);
        }
    }

    /// <summary>The smallest value of the source field among the items.</summary>
    public class MinFunction : AggregateFunction
    {
        protected override object Aggregate(IList<object> items) => items.Select(FieldValue).DefaultIfEmpty().Min();
    }
}

namespace Telerik.Windows.Documents.Model
{
    /// <summary>An image of a document, read from its stream.</summary>
    public class ImageInline
    {
        public ImageInline(Stream imageStream, Size size, string extension)
        {
            ImageSource = imageStream;
            Size = size;
            Extension = extension;
        }

        public Stream ImageSource { get; }

        public Size Size { get; }

        public string Extension { get; }
    }
}
