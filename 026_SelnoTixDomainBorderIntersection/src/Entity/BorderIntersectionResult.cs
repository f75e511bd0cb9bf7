/*
 * Holds the items produced by a border intersection run. The collection is observable and is
 * created empty, so Items starts out non-null.
 */
using System.Collections.ObjectModel;

namespace SelnoTix.Domain.BorderIntersection.Entity
{ 
    public class BorderIntersectionResult
    {
        public BorderIntersectionResult()
        {
            Items = new ObservableCollection<BorderIntersectionItem>();
        }

        public ObservableCollection<BorderIntersectionItem> Items { get; set; }
    }
}
