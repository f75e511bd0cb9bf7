/*
 * Exposes a List of EOrganizedTrack through the IEOrganizedTrackCollection interface. Each
 * interface member is implemented explicitly and passes its arguments unchanged to the inherited
 * List member of the same name. The collection therefore behaves as a List whether it is reached
 * through the class or through the interface. Explicit members can only be reached through an
 * interface reference, so the plain calls inside them bind to the public List methods rather than
 * back to themselves.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks
{
    /// <summary>
    /// Class describes an organized track
    /// </summary>
    public class EOrganizedTrackCollection : List<EOrganizedTrack>, IEOrganizedTrackCollection
    {
        #region Constructors
        /// <summary>
        /// Default constructor
        /// </summary>
        public EOrganizedTrackCollection() : base()
        {

        }

        #endregion Constructors

        #region IOrganizedTrack members
        /// <summary>
        /// Appends the tracks in enumeration order after the existing ones; a null collection makes
        /// List throw ArgumentNullException.
        /// </summary>
        void IEOrganizedTrackCollection.AddRange(IEnumerable<EOrganizedTrack> collection)
        {
            AddRange(collection);
        }

        /// <summary>
        /// The returned wrapper is a read-only view over this list, not a copy, so tracks added or
        /// removed later show through it.
        /// </summary>
        System.Collections.ObjectModel.ReadOnlyCollection<EOrganizedTrack> IEOrganizedTrackCollection.AsReadOnly()
        {
            return AsReadOnly();
        }

        /// <summary>
        /// Every BinarySearch form requires the searched range to be sorted by the same ordering. A
        /// miss returns the bitwise complement of the insertion index, so -3 means the item would
        /// go at index 2.
        /// </summary>
        int IEOrganizedTrackCollection.BinarySearch(int index, int count, EOrganizedTrack item, IComparer<EOrganizedTrack> comparer)
        {
            return BinarySearch(index, count, item, comparer);
        }

        /// <summary>
        /// With no comparer, List uses the default comparer, which needs EOrganizedTrack to be
        /// comparable; otherwise List throws InvalidOperationException.
        /// </summary>
        int IEOrganizedTrackCollection.BinarySearch(EOrganizedTrack item)
        {
            return BinarySearch(item);
        }

        int IEOrganizedTrackCollection.BinarySearch(EOrganizedTrack item, IComparer<EOrganizedTrack> comparer)
        {
            return BinarySearch(item, comparer);
        }

        /// <summary>
        /// Setting Capacity below the current Count makes List throw ArgumentOutOfRangeException.
        /// </summary>
        int IEOrganizedTrackCollection.Capacity
        {
            get
            {
                return Capacity;
            }
            set
            {
                Capacity = value;
            }
        }

        /// <summary>
        /// Copies from the start of the target array, which must have room for every track;
        /// otherwise List throws ArgumentException.
        /// </summary>
        void IEOrganizedTrackCollection.CopyTo(EOrganizedTrack[] array)
        {
            CopyTo(array);
        }

        void IEOrganizedTrackCollection.CopyTo(int index, EOrganizedTrack[] array, int arrayIndex, int count)
        {
            CopyTo(index, array, arrayIndex, count);
        }

        /// <summary>
        /// Returns false for an empty collection, whatever the predicate.
        /// </summary>
        bool IEOrganizedTrackCollection.Exists(Predicate<EOrganizedTrack> match)
        {
            return Exists(match);
        }

        /// <summary>
        /// Find and FindLast return null when no track matches, because EOrganizedTrack is a class.
        /// </summary>
        EOrganizedTrack IEOrganizedTrackCollection.Find(Predicate<EOrganizedTrack> match)
        {
            return Find(match);
        }

        List<EOrganizedTrack> IEOrganizedTrackCollection.FindAll(Predicate<EOrganizedTrack> match)
        {
            return FindAll(match);
        }

        /// <summary>
        /// The FindIndex and FindLastIndex forms return -1 when no track matches.
        /// </summary>
        int IEOrganizedTrackCollection.FindIndex(Predicate<EOrganizedTrack> match)
        {
            return FindIndex(match);
        }

        int IEOrganizedTrackCollection.FindIndex(int startIndex, Predicate<EOrganizedTrack> match)
        {
            return FindIndex(startIndex, match);
        }

        int IEOrganizedTrackCollection.FindIndex(int startIndex, int count, Predicate<EOrganizedTrack> match)
        {
            return FindIndex(startIndex, count, match);
        }

        EOrganizedTrack IEOrganizedTrackCollection.FindLast(Predicate<EOrganizedTrack> match)
        {
            return FindLast(match);
        }

        int IEOrganizedTrackCollection.FindLastIndex(Predicate<EOrganizedTrack> match)
        {
            return FindLastIndex(match);
        }

        int IEOrganizedTrackCollection.FindLastIndex(int startIndex, Predicate<EOrganizedTrack> match)
        {
            return FindLastIndex(startIndex, match);
        }

        int IEOrganizedTrackCollection.FindLastIndex(int startIndex, int count, Predicate<EOrganizedTrack> match)
        {
            return FindLastIndex(startIndex, count, match);
        }

        void IEOrganizedTrackCollection.ForEach(Action<EOrganizedTrack> action)
        {
            ForEach(action);
        }

        /// <summary>
        /// Returns List's struct enumerator; changing the collection while it is in use makes the
        /// next MoveNext throw InvalidOperationException.
        /// </summary>
        List<EOrganizedTrack>.Enumerator IEOrganizedTrackCollection.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// GetRange builds a new list that holds the same track references, so a track changed
        /// through it is changed here too.
        /// </summary>
        List<EOrganizedTrack> IEOrganizedTrackCollection.GetRange(int index, int count)
        {
            return GetRange(index, count);
        }

        int IEOrganizedTrackCollection.IndexOf(EOrganizedTrack item, int index)
        {
            return IndexOf(item, index);
        }

        int IEOrganizedTrackCollection.IndexOf(EOrganizedTrack item, int index, int count)
        {
            return IndexOf(item, index, count);
        }

        void IEOrganizedTrackCollection.InsertRange(int index, IEnumerable<EOrganizedTrack> collection)
        {
            InsertRange(index, collection);
        }

        int IEOrganizedTrackCollection.LastIndexOf(EOrganizedTrack item)
        {
            return LastIndexOf(item);
        }

        /// <summary>
        /// Searches backward from index towards the start of the list.
        /// </summary>
        int IEOrganizedTrackCollection.LastIndexOf(EOrganizedTrack item, int index)
        {
            return LastIndexOf(item, index);
        }

        int IEOrganizedTrackCollection.LastIndexOf(EOrganizedTrack item, int index, int count)
        {
            return LastIndexOf(item, index, count);
        }

        /// <summary>
        /// Returns how many tracks were removed.
        /// </summary>
        int IEOrganizedTrackCollection.RemoveAll(Predicate<EOrganizedTrack> match)
        {
            return RemoveAll(match);
        }

        void IEOrganizedTrackCollection.RemoveRange(int index, int count)
        {
            RemoveRange(index, count);
        }

        void IEOrganizedTrackCollection.Reverse()
        {
            Reverse();
        }

        void IEOrganizedTrackCollection.Reverse(int index, int count)
        {
            Reverse(index, count);
        }

        /// <summary>
        /// List.Sort is not stable, so tracks that compare equal may change their relative order.
        /// </summary>
        void IEOrganizedTrackCollection.Sort()
        {
            Sort();
        }

        void IEOrganizedTrackCollection.Sort(IComparer<EOrganizedTrack> comparer)
        {
            Sort(comparer);
        }

        void IEOrganizedTrackCollection.Sort(int index, int count, IComparer<EOrganizedTrack> comparer)
        {
            Sort(index, count, comparer);
        }

        void IEOrganizedTrackCollection.Sort(Comparison<EOrganizedTrack> comparison)
        {
            Sort(comparison);
        }

        EOrganizedTrack[] IEOrganizedTrackCollection.ToArray()
        {
            return ToArray();
        }

        void IEOrganizedTrackCollection.TrimExcess()
        {
            TrimExcess();
        }

        /// <summary>
        /// Returns true for an empty collection, whatever the predicate.
        /// </summary>
        bool IEOrganizedTrackCollection.TrueForAll(Predicate<EOrganizedTrack> match)
        {
            return TrueForAll(match);
        }

        #endregion IOrganizedTrack members
    }
}
