/*
 * Declares a contract for an ordered, index-addressable collection of organized track route points
 * whose members copy the public method shapes of List<T>, with the element type fixed. Several
 * return types name List<T> directly, which binds callers and implementers to that class rather
 * than to an abstraction. No collection interface is inherited, so enumeration and counting come
 * only from the members declared here.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// An interface for a collection of organized track route points.
    /// </summary>
    public interface IEOrganizedTrackRoutePointCollection
    {
        void Add(IEOrganizedTrackRoutePoint item);
        void AddRange(IEnumerable<IEOrganizedTrackRoutePoint> collection);
        ReadOnlyCollection<IEOrganizedTrackRoutePoint> AsReadOnly();
        /// <summary>
        /// Index and count bound the searched slice; as with List&lt;T&gt;.BinarySearch, whose
        /// signature this copies, the slice must already be sorted by the same comparer, and a
        /// negative result is the bitwise complement of the insertion point, e.g. -3 (~2) means the
        /// item belongs at index 2.
        /// </summary>
        int BinarySearch(int index, int count, IEOrganizedTrackRoutePoint item, IComparer<IEOrganizedTrackRoutePoint> comparer);
        int BinarySearch(IEOrganizedTrackRoutePoint item);
        int BinarySearch(IEOrganizedTrackRoutePoint item, IComparer<IEOrganizedTrackRoutePoint> comparer);
        void Clear();
        bool Contains(IEOrganizedTrackRoutePoint item);
        void CopyTo(IEOrganizedTrackRoutePoint[] array);
        void CopyTo(int index, IEOrganizedTrackRoutePoint[] array, int arrayIndex, int count);
        void CopyTo(IEOrganizedTrackRoutePoint[] array, int arrayIndex);
        bool Exists(Predicate<IEOrganizedTrackRoutePoint> match);
        IEOrganizedTrackRoutePoint Find(Predicate<IEOrganizedTrackRoutePoint> match);
        /// <summary>
        /// Returns a plain List&lt;T&gt; rather than this interface, so the matches are not an
        /// instance of this collection type.
        /// </summary>
        List<IEOrganizedTrackRoutePoint> FindAll(Predicate<IEOrganizedTrackRoutePoint> match);
        int FindIndex(Predicate<IEOrganizedTrackRoutePoint> match);
        int FindIndex(int startIndex, Predicate<IEOrganizedTrackRoutePoint> match);
        int FindIndex(int startIndex, int count, Predicate<IEOrganizedTrackRoutePoint> match);
        IEOrganizedTrackRoutePoint FindLast(Predicate<IEOrganizedTrackRoutePoint> match);
        int FindLastIndex(Predicate<IEOrganizedTrackRoutePoint> match);
        int FindLastIndex(int startIndex, Predicate<IEOrganizedTrackRoutePoint> match);
        int FindLastIndex(int startIndex, int count, Predicate<IEOrganizedTrackRoutePoint> match);
        void ForEach(Action<IEOrganizedTrackRoutePoint> action);
        /// <summary>
        /// Returning the struct List&lt;T&gt;.Enumerator lets foreach over this interface work
        /// through the GetEnumerator pattern; since IEnumerable&lt;T&gt; is not inherited, LINQ and
        /// APIs taking IEnumerable&lt;T&gt; cannot accept this type directly.
        /// </summary>
        List<IEOrganizedTrackRoutePoint>.Enumerator GetEnumerator();
        List<IEOrganizedTrackRoutePoint> GetRange(int index, int count);
        int IndexOf(IEOrganizedTrackRoutePoint item);
        int IndexOf(IEOrganizedTrackRoutePoint item, int index);
        int IndexOf(IEOrganizedTrackRoutePoint item, int index, int count);
        void Insert(int index, IEOrganizedTrackRoutePoint item);
        void InsertRange(int index, IEnumerable<IEOrganizedTrackRoutePoint> collection);
        int LastIndexOf(IEOrganizedTrackRoutePoint item);
        int LastIndexOf(IEOrganizedTrackRoutePoint item, int index);
        int LastIndexOf(IEOrganizedTrackRoutePoint item, int index, int count);
        bool Remove(IEOrganizedTrackRoutePoint item);
        int RemoveAll(Predicate<IEOrganizedTrackRoutePoint> match);
        void RemoveAt(int index);
        void RemoveRange(int index, int count);
        void Reverse();
        void Reverse(int index, int count);
        /// <summary>
        /// The parameterless overload relies on the element type's default comparer; List&lt;T&gt;
        /// throws InvalidOperationException when elements provide no comparison.
        /// </summary>
        void Sort();
        void Sort(IComparer<IEOrganizedTrackRoutePoint> comparer);
        void Sort(int index, int count, IComparer<IEOrganizedTrackRoutePoint> comparer);
        void Sort(Comparison<IEOrganizedTrackRoutePoint> comparison);
        IEOrganizedTrackRoutePoint[] ToArray();
        void TrimExcess();
        bool TrueForAll(Predicate<IEOrganizedTrackRoutePoint> match);

        /// <summary>
        /// The number of elements that the collection can initially store without
        /// resizing. The capacity grows automatically as elements are added to the
        /// collection. The capacity cannot be set below the current count of the
        /// collection.
        /// </summary>
        int Capacity { get; set; }

        /// <summary>
        /// Gets the number of elements actually contained in the collection.
        /// </summary>
        int Count { get; }

        /// <summary>
        /// Gets or sets the element at the specified index.
        /// </summary>
        IEOrganizedTrackRoutePoint this[int index] { get; set; }
    }
}
