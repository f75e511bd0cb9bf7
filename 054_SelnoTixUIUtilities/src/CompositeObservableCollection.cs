/*
 * Presents several ObservableCollection sources as one flat sequence and raises their changes
 * again as its own CollectionChanged events, so a bound view updates when any source changes.
 * Items are enumerated source by source, in the order the sources were added. Raised events carry
 * only the items, with no indexes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.UIUtilities {
    // Normal CollectionView doesn't let you add/remove elements to its internal collections.
    public class CompositeObservableCollection<T> : IEnumerable<T>, INotifyCollectionChanged {
        public CompositeObservableCollection() {
            listOfLists = new List<ObservableCollection<T>>();
        }
        /// <summary>
        /// A source is stored and subscribed to only once, but the Add event, carrying a snapshot
        /// list of its current items, is raised on every call.
        /// </summary>
        public void AddSource( ObservableCollection<T> collection ) {
            if(!listOfLists.Contains(collection) ) {
                listOfLists.Add( collection );
                collection.CollectionChanged += collection_CollectionChanged;
            }
            OnCollectionChanged( new NotifyCollectionChangedEventArgs( NotifyCollectionChangedAction.Add, collection.ToList() ) );
        }
        /// <summary>
        /// Later changes to the removed source are no longer passed on, and enumeration stops
        /// yielding its items.
        /// </summary>
        public void RemoveSource( ObservableCollection<T> collection ) {
            if (listOfLists.Contains( collection )) {
                listOfLists.Remove( collection );
                collection.CollectionChanged -= collection_CollectionChanged;
            }
        }
        void collection_CollectionChanged( object sender, NotifyCollectionChangedEventArgs e ) {
            // Add, Remove and Reset are passed on; Replace and Move fall to default and raise
            // nothing. A reset of one source is reported as a reset of the whole composite.
            switch (e.Action) {
                case NotifyCollectionChangedAction.Add:
                    OnCollectionChanged( new NotifyCollectionChangedEventArgs( NotifyCollectionChangedAction.Add, e.NewItems ) );
                    break;
                case NotifyCollectionChangedAction.Remove:
                    OnCollectionChanged( new NotifyCollectionChangedEventArgs( NotifyCollectionChangedAction.Remove, e.OldItems ) );
                    break;
                case NotifyCollectionChangedAction.Reset:
                    OnCollectionChanged( new NotifyCollectionChangedEventArgs( NotifyCollectionChangedAction.Reset ) );
                    break;
                default:
                    break;
            }
        }
        /// <summary>
        /// Sources are read lazily as enumeration proceeds, so changing a source during enumeration
        /// makes its enumerator throw.
        /// </summary>
        public IEnumerator<T> GetEnumerator() {
            foreach (var subCollection in listOfLists) {
                foreach (var element in subCollection) {
                    yield return element;
                }
            }
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }

        public event NotifyCollectionChangedEventHandler CollectionChanged;
        protected virtual void OnCollectionChanged( NotifyCollectionChangedEventArgs e ) {
            if (CollectionChanged != null) {
                CollectionChanged( this, e );
            }
        }

        private List<ObservableCollection<T>> listOfLists;
    }
}
