/*
 * Keeps one process-wide list of running loads in an ObservableCollection that a progress display
 * can bind to. Loads are found by name together with module Guid. The static helpers add items,
 * remove them by that key, or remove every item of one module. m_itemsLock guards each change to
 * the list, and readers outside this class also take it. Indeterminate loads started through
 * StartIndeterminateLoad get random keys and remove themselves when disposed.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace SelnoTix.UIUtilities.ASMultiProgressBar {
	public class ASLoadHelper {
		private readonly ObservableCollection<ASProgressItem> items;

        public static ASLoadHelper Instance {
            get { return m_instance; }
        }

		public ObservableCollection<ASProgressItem> Items {
			get { return items; }
		}

        /// <summary>
        /// This is internal so ASMultiProgressBar can copy Items under the same lock. Monitor locks
        /// are reentrant, so the static methods can hold it while the private add and remove
        /// helpers take it again.
        /// </summary>
        internal readonly object m_itemsLock = new object();
        private static readonly ASLoadHelper m_instance = new ASLoadHelper();

		private ASLoadHelper() {
			items = new ObservableCollection<ASProgressItem>();
		}

        /// <summary>
        /// Returns false and adds nothing when an item with the same id and module already exists.
        /// The check and the insert share one lock, so two callers cannot both add the same key.
        /// </summary>
        public static bool StartManualIndeterminateLoad(string id, string labelText, Guid moduleGuid) {
            lock (Instance.m_itemsLock) {
                if (Instance.HasLoadName(id, moduleGuid)) {
                    return false;
                }
                var hm = new ASIndeterminateProgressItem(id, labelText, moduleGuid);
                Instance.InsertProgressItem(hm);
                return true;
            }
        }

        public bool HasLoadName(string id, Guid moduleGuid)
        {
            lock (m_itemsLock) {
                foreach (var item in items) {
                    if (item.LoadItemName.Equals(id)) {
                        if (item.ModuleId.Equals(moduleGuid)) {
                            return true;
                        }
                    }
                }
                return false;
            }
        }

        /// <summary>
        /// There is no duplicate check here, so repeated calls with one id and module add several
        /// items. LoadEnded later removes all of them together.
        /// </summary>
        public static ASDeterminateProgressItem StartManualDeterminateLoad(string id, string labelText, Guid moduleGuid) {
			var hm = new ASDeterminateProgressItem(id, labelText, moduleGuid);
			Instance.InsertProgressItem(hm);
			return hm;
		}

		/// <summary>
		/// Removes every item whose name and module match and returns false if none did. The
		/// matches are copied with ToList first, because removing while enumerating Items would
		/// throw.
		/// </summary>
		public static bool LoadEnded(string id, Guid moduleGuid) {
			lock (Instance.m_itemsLock) {
				var hmm = Instance.Items.Where(item => item.LoadItemName.Equals(id) && item.ModuleId == moduleGuid).ToList();
                if (hmm.Any() == false) {
                    return false;
                }
				foreach (var x in hmm) {
					Instance.RemoveProgressItem(x);
				}
				return true;
			}
		}
		
		private void RemoveProgressItem(ASProgressItem item) {
			lock (Instance.m_itemsLock) {
                items.Remove(item);
			}
		}

		private void InsertProgressItem(ASProgressItem item) {
			lock (Instance.m_itemsLock) {
                Items.Add(item);
			}
		}

		/// <summary>
		/// The id and module Guid are both fresh, so LoadEnded and AbortAllCalculationsFromModule
		/// cannot reach this item. It leaves the list only when the caller disposes it, through the
		/// Disposing handler.
		/// </summary>
		public static ASIndeterminateProgressItem StartIndeterminateLoad(string labelText) {
			string id = Guid.NewGuid().ToString();
            var moduleId = Guid.NewGuid();
            var item = new ASIndeterminateProgressItem(id, labelText, moduleId);
			EventHandler eventHandler = (s, e) => { Instance.RemoveProgressItem(item); };
			item.Disposing += eventHandler;
			Instance.InsertProgressItem(item);
			return item;
		}

        public static void AbortAllCalculationsFromModule(Guid moduleId) {
            lock (Instance.m_itemsLock) {
                // ToArray takes a snapshot so that items can be removed while looping.
                foreach (var item in Instance.Items.Where(x => x.ModuleId == moduleId).ToArray()) {
                    Instance.RemoveProgressItem(item);
                }
            }
        }
	}
}
