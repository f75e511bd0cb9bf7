/*
 * Holds EtopsArea objects in an observable list built from area names; InsertSorted keeps Name
 * order only when the list is already sorted.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace SelnoTix.EtopsAreaManager
{
    /// <summary>
    /// Collection class for <see cref="EtopsArea"/>s, uses ID "Name" as index.
    /// </summary>
    public class EtopsAreas : ObservableCollection<EtopsArea>
    {
        /// <summary>
        /// Names are added in the given order, not sorted, and each is marked as already in the
        /// database; null yields an empty collection.
        /// </summary>
        public EtopsAreas(IEnumerable<string> areas)
        {
            if (areas == null)
                return;

            foreach (var area in areas)
            {
                Add(new EtopsArea(area));
            }
        }
        public void InsertSorted(EtopsArea area)
        {
            for (int i = 0; i < Count; i++)
            {
                // Inserts before the first equal or larger Name, so adding B to A, C gives A, B,
                // C.
                if (this[i].CompareTo(area) >= 0)
                {
                    Insert(i, area);
                    return;
                }
            }

            // Else: just add it
            Add(area);
        }

        public void ReplaceSorted(EtopsArea replaceItem, EtopsArea newItem)
        {
            Remove(replaceItem);
            InsertSorted(newItem);
        }
    }
}
