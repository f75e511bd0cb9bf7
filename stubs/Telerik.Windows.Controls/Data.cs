// Stand-in for Telerik UI for WPF's data layer (Telerik.Windows.Data), commercial and not to be
// had: filter descriptors that test an item's property by name, a composite of them that all must
// pass, and the grid's collection view over a list.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Data;

namespace Telerik.Windows.Data
{
    public interface IFilterDescriptor
    {
        bool SatisfiesFilter(object item);
    }

    /// <summary>Compares the item's property named Member with Value by Operator.</summary>
    public partial class FilterDescriptor : IFilterDescriptor
    {
        public string Member { get; set; }

        public FilterOperator Operator { get; set; }

        public object Value { get; set; }

        public bool SatisfiesFilter(object item)
        {
            object value = item?.GetType().GetProperty(Member)?.GetValue(item);
            switch (Operator)
            {
                case FilterOperator.IsNotNull:
                    return value != null;
                case FilterOperator.Contains:
                    return value != null && Value != null && value.ToString().Contains(Value.ToString());
                case FilterOperator.IsGreaterThanOrEqualTo:
                    return value != null && Comparer.Default.Compare(value, Value) >= 0;
                case FilterOperator.IsLessThanOrEqualTo:
                    return value != null && Comparer.Default.Compare(value, Value) <= 0;
                default:
                    return Equals(value, Value);
            }
        }
    }

    /// <summary>An item passes when it passes every descriptor of FilterDescriptors.</summary>
    public class CompositeFilterDescriptor : IFilterDescriptor
    {
        public Collection<IFilterDescriptor> FilterDescriptors { get; } = new Collection<IFilterDescriptor>();

        public bool SatisfiesFilter(object item) => FilterDescriptors.All(f => f.SatisfiesFilter(item));
    }

    /// <summary>The grid's view of a list; items pass the FilterDescriptors that are set.</summary>
    public class QueryableCollectionView : ListCollectionView, IDisposable
    {
        public QueryableCollectionView(IEnumerable source) : base(source as IList ?? source.Cast<object>().ToList())
        {
            FilterDescriptors.CollectionChanged += (s, e) => Filter = FilterDescriptors.Count == 0 ? null : (Predicate<object>)(i => FilterDescriptors.All(f => f.SatisfiesFilter(i)));
        }

        public ObservableCollection<IFilterDescriptor> FilterDescriptors { get; } = new ObservableCollection<IFilterDescriptor>();

        public void Dispose()
        {
            DetachFromSourceCollection();
        }
    }
}
