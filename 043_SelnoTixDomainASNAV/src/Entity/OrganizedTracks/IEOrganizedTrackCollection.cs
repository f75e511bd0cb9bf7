/*
 * Declares list operations over EOrganizedTrack with the same signatures as
 * List<EOrganizedTrack>'s own members. A class deriving from that list therefore meets this
 * interface without code of its own, as EOrganizedTrackRoutePointCollection does for route points.
 * Callers holding only the interface can still add, find, sort and index tracks directly.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// The tracks of a publication, with the members of a list.
    /// </summary>
    public interface IEOrganizedTrackCollection
    {
        /// <summary>
        /// Items are the concrete EOrganizedTrack, not IEOrganizedTrack, so another implementation
        /// of the track interface cannot be added.
        /// </summary>
        void Add(EOrganizedTrack item);
        void AddRange(IEnumerable<EOrganizedTrack> collection);
        ReadOnlyCollection<EOrganizedTrack> AsReadOnly();
        /// <summary>
        /// With a List behind it, the range must already be sorted by the same comparer, and a miss
        /// returns the bitwise complement of the index where the item would go.
        /// </summary>
        int BinarySearch(int index, int count, EOrganizedTrack item, IComparer<EOrganizedTrack> comparer);
        int BinarySearch(EOrganizedTrack item);
        int BinarySearch(EOrganizedTrack item, IComparer<EOrganizedTrack> comparer);
        void Clear();
        bool Contains(EOrganizedTrack item);
        void CopyTo(EOrganizedTrack[] array);
        void CopyTo(int index, EOrganizedTrack[] array, int arrayIndex, int count);
        void CopyTo(EOrganizedTrack[] array, int arrayIndex);
        bool Exists(Predicate<EOrganizedTrack> match);
        EOrganizedTrack Find(Predicate<EOrganizedTrack> match);
        List<EOrganizedTrack> FindAll(Predicate<EOrganizedTrack> match);
        int FindIndex(Predicate<EOrganizedTrack> match);
        int FindIndex(int startIndex, Predicate<EOrganizedTrack> match);
        int FindIndex(int startIndex, int count, Predicate<EOrganizedTrack> match);
        EOrganizedTrack FindLast(Predicate<EOrganizedTrack> match);
        int FindLastIndex(Predicate<EOrganizedTrack> match);
        int FindLastIndex(int startIndex, Predicate<EOrganizedTrack> match);
        int FindLastIndex(int startIndex, int count, Predicate<EOrganizedTrack> match);
        void ForEach(Action<EOrganizedTrack> action);
        /// <summary>
        /// Returning List's struct enumerator matches the signature List&lt;EOrganizedTrack&gt;
        /// already has, and lets foreach over the interface run without boxing.
        /// </summary>
        List<EOrganizedTrack>.Enumerator GetEnumerator();
        List<EOrganizedTrack> GetRange(int index, int count);
        int IndexOf(EOrganizedTrack item);
        int IndexOf(EOrganizedTrack item, int index);
        int IndexOf(EOrganizedTrack item, int index, int count);
        void Insert(int index, EOrganizedTrack item);
        void InsertRange(int index, IEnumerable<EOrganizedTrack> collection);
        int LastIndexOf(EOrganizedTrack item);
        int LastIndexOf(EOrganizedTrack item, int index);
        int LastIndexOf(EOrganizedTrack item, int index, int count);
        bool Remove(EOrganizedTrack item);
        int RemoveAll(Predicate<EOrganizedTrack> match);
        void RemoveAt(int index);
        void RemoveRange(int index, int count);
        void Reverse();
        void Reverse(int index, int count);
        void Sort();
        void Sort(IComparer<EOrganizedTrack> comparer);
        void Sort(int index, int count, IComparer<EOrganizedTrack> comparer);
        void Sort(Comparison<EOrganizedTrack> comparison);
        EOrganizedTrack[] ToArray();
        void TrimExcess();
        bool TrueForAll(Predicate<EOrganizedTrack> match);
        int Capacity { get; set; }
        int Count { get; }
        /// <summary>
        /// With a List behind it, an index outside 0 to Count-1 throws ArgumentOutOfRangeException;
        /// Capacity does not widen that range.
        /// </summary>
        EOrganizedTrack this[int index] { get; set; }
    }
}
