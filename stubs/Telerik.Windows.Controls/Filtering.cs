// Stand-in for Telerik UI for WPF's data filtering (Telerik.Windows.Data), a commercial library that can't be
// had here: the filter descriptors the suite builds and the grid's FilterDescriptors. A descriptor tests an
// item by the value at its member path (e.g. "IsValid.Value"); the grid shows the items that every
// descriptor lets through.
using System;
using System.Collections.ObjectModel;
using System.Linq;
using Telerik.Windows.Data;

namespace Telerik.Windows.Data
{
    public enum FilterOperator
    {
        IsEqualTo,
        IsNotEqualTo,
        Contains,
        IsNotEmpty,
        IsNotNull,
        IsGreaterThanOrEqualTo,
        IsLessThanOrEqualTo
    }

    public enum FilterCompositionLogicalOperator
    {
        And,
        Or
    }

    public interface IFilterDescriptor
    {
        /// <summary>True when the item passes the filter.</summary>
        bool SatisfiesFilter(object item);
    }

    public class FilterDescriptorCollection : ObservableCollection<IFilterDescriptor>
    {
    }

    public class FilterDescriptor : IFilterDescriptor
    {
        public string Member { get; set; }

        public FilterOperator Operator { get; set; }

        public object Value { get; set; }

        public bool IsCaseSensitive { get; set; } = true;

        public Type MemberType { get; set; }

        public bool SatisfiesFilter(object item)
        {
            object memberValue = item;
            Type memberType = item == null ? null : item.GetType();
            foreach (var name in (Member ?? string.Empty).Split(new[] { '.' }, StringSplitOptions.RemoveEmptyEntries))
            {
                if (memberValue == null)
                {
                    break;
                }
                if (Nullable.GetUnderlyingType(memberType) != null && name == "Value")
                {
                    // A boxed nullable is its value already.
                    memberType = Nullable.GetUnderlyingType(memberType);
                    continue;
                }
                var property = memberType.GetProperty(name);
                memberValue = property == null ? null : property.GetValue(memberValue, null);
                memberType = property == null ? null : property.PropertyType;
            }
            string text = memberValue == null ? null : Convert.ToString(memberValue, System.Globalization.CultureInfo.InvariantCulture);
            string value = Value == null ? null : Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture);
            var comparison = IsCaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            switch (Operator)
            {
                case FilterOperator.IsEqualTo:
                    return string.Equals(text, value, comparison);
                case FilterOperator.IsNotEqualTo:
                    return !string.Equals(text, value, comparison);
                case FilterOperator.Contains:
                    return text != null && value != null && text.IndexOf(value, comparison) >= 0;
                case FilterOperator.IsNotNull:
                    return memberValue != null;
                case FilterOperator.IsGreaterThanOrEqualTo:
                    return memberValue != null && System.Collections.Comparer.Default.Compare(memberValue, Value) >= 0;
                case FilterOperator.IsLessThanOrEqualTo:
                    return memberValue != null && System.Collections.Comparer.Default.Compare(memberValue, Value) <= 0;
                default:
                    return !string.IsNullOrEmpty(text);
            }
        }
    }

    public class CompositeFilterDescriptor : IFilterDescriptor
    {
        public FilterDescriptorCollection FilterDescriptors { get; } = new FilterDescriptorCollection();

        public FilterCompositionLogicalOperator LogicalOperator { get; set; }

        public bool SatisfiesFilter(object item)
        {
            return LogicalOperator == FilterCompositionLogicalOperator.And
                ? FilterDescriptors.All(d => d.SatisfiesFilter(item))
                : FilterDescriptors.Any(d => d.SatisfiesFilter(item));
        }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    /// <summary>One condition of a column's filter: the column's value against a value.</summary>
    public class FieldFilterCondition
    {
        public FilterOperator Operator { get; set; } = FilterOperator.IsEqualTo;

        public object Value { get; set; }

        public bool IsCaseSensitive { get; set; }

        internal bool IsSet => Value != null && !(Value is string text && text.Length == 0);
    }

    public class FieldFilter
    {
        public FieldFilterCondition Filter1 { get; } = new FieldFilterCondition();

        public FieldFilterCondition Filter2 { get; } = new FieldFilterCondition();
    }

    public interface IColumnFilterDescriptor : IFilterDescriptor
    {
        GridViewColumn Column { get; }

        bool IsActive { get; }

        FieldFilter FieldFilter { get; }

        void SuspendNotifications();

        void ResumeNotifications();
    }

    /// <summary>
    /// The filter a user sets on a column: the rows whose value at the column's member path meets both set
    /// conditions. While notifications are suspended the grid is not refiltered.
    /// </summary>
    public class ColumnFilterDescriptor : IColumnFilterDescriptor
    {
        private int _suspended;

        public ColumnFilterDescriptor(GridViewColumn column)
        {
            Column = column;
        }

        public GridViewColumn Column { get; }

        public FieldFilter FieldFilter { get; } = new FieldFilter();

        public bool IsActive => FieldFilter.Filter1.IsSet || FieldFilter.Filter2.IsSet;

        public void SuspendNotifications()
        {
            _suspended++;
        }

        public void ResumeNotifications()
        {
            if (_suspended > 0 && --_suspended == 0)
            {
                Column.RefreshGridFilter();
            }
        }

        public bool SatisfiesFilter(object item)
        {
            return new[] { FieldFilter.Filter1, FieldFilter.Filter2 }.Where(f => f.IsSet).All(f => new FilterDescriptor
            {
                Member = Column.SortMemberPath ?? Column.UniqueName,
                Operator = f.Operator,
                Value = f.Value,
                IsCaseSensitive = f.IsCaseSensitive
            }.SatisfiesFilter(item));
        }
    }
}

namespace Telerik.Windows.Controls
{
    using Telerik.Windows.Controls.GridView;

    public class SelectionChangeEventArgs : System.Windows.Controls.SelectionChangedEventArgs
    {
        public SelectionChangeEventArgs(System.Windows.RoutedEvent routedEvent, System.Collections.IList removedItems, System.Collections.IList addedItems)
            : base(routedEvent, removedItems, addedItems)
        {
        }
    }

    public partial class GridViewColumn
    {
        private ColumnFilterDescriptor _columnFilterDescriptor;

        public IColumnFilterDescriptor ColumnFilterDescriptor => _columnFilterDescriptor ?? (_columnFilterDescriptor = new ColumnFilterDescriptor(this));

        internal bool FilterSatisfiedBy(object item)
        {
            return _columnFilterDescriptor == null || !_columnFilterDescriptor.IsActive || _columnFilterDescriptor.SatisfiesFilter(item);
        }

        internal void RefreshGridFilter()
        {
            (DataGridOwner as RadGridView)?.ApplyFilters();
        }
    }

    public partial class RadGridView
    {
        /// <summary>Raised after selection changes, with Telerik's event arguments.</summary>
        public new event System.EventHandler<SelectionChangeEventArgs> SelectionChanged;

        protected override void OnItemsSourceChanged(System.Collections.IEnumerable oldValue, System.Collections.IEnumerable newValue)
        {
            base.OnItemsSourceChanged(oldValue, newValue);
            ApplyFilters();
        }

        private void RaiseSelectionChange(System.Windows.Controls.SelectionChangedEventArgs e)
        {
            SelectionChanged?.Invoke(this, new SelectionChangeEventArgs(e.RoutedEvent, e.RemovedItems, e.AddedItems));
        }

        internal void ApplyFilters()
        {
            Items.Filter = FilterDescriptors.Count == 0 && !Columns.Any(c => c.ColumnFilterDescriptor.IsActive)
                ? null
                : new Predicate<object>(item => FilterDescriptors.All(d => d.SatisfiesFilter(item)) && Columns.All(c => c.FilterSatisfiedBy(item)));
        }

        private FilterDescriptorCollection _filterDescriptors;

        /// <summary>The grid's filters: the rows are the items that pass every one.</summary>
        public FilterDescriptorCollection FilterDescriptors
        {
            get
            {
                if (_filterDescriptors == null)
                {
                    _filterDescriptors = new FilterDescriptorCollection();
                    _filterDescriptors.CollectionChanged += (s, e) => ApplyFilters();
                }
                return _filterDescriptors;
            }
        }
    }
}
