// Stand-in for Telerik UI for WPF's data layer (Telerik.Windows.Data), commercial and not to be
// had: the grid's collection view over a list, showing the items that its filter descriptors
// (Filtering.cs) let through.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Data;

namespace Telerik.Windows.Data
{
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
