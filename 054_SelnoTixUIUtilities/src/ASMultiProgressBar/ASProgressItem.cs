/*
 * A running load with a name, a display text and a module Guid, all set once in the constructor,
 * with property change notifications. Dispose releases nothing itself. It only raises Disposing,
 * which ASLoadHelper uses to drop loads started through StartIndeterminateLoad.
 */
using System;
using System.ComponentModel;

namespace SelnoTix.UIUtilities.ASMultiProgressBar {
	public class ASProgressItem : INotifyPropertyChanged, IDisposable {
		private string _loadingText;
	    private string _loadItemName;
		private Guid _moduleId;

        public string LoadItemName {
            get { return _loadItemName; }
            private set {
                _loadItemName = value;
                NotifyPropertyChanged(LoadItemName);
            }
        }

		public string LoadingText {
			get { return _loadingText; }
			private set {
				_loadingText = value;
				NotifyPropertyChanged(LoadingText);
			}
		}

		public Guid ModuleId {
			get { return _moduleId; }
			private set {
				_moduleId = value;
				NotifyPropertyChanged("ModuleId");
			}
		}

        /// <summary>
        /// The setters are private, so these values are fixed after construction. Their
        /// notifications fire before anyone can have subscribed.
        /// </summary>
        public ASProgressItem(string loadingItemName, string loadingText, Guid moduleId) {
			LoadItemName = loadingItemName;
			LoadingText = loadingText;
			ModuleId = moduleId;
		}

		protected void NotifyPropertyChanged(string info) {
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(info));
		}

		#region INotifyPropertyChanged Members

		public event PropertyChangedEventHandler PropertyChanged;

		#endregion

		#region IDisposable Members

	    public event EventHandler Disposing;

		/// <summary>
		/// Each call raises Disposing again, so disposing twice notifies listeners twice.
		/// </summary>
		public void Dispose() {
			Disposing?.Invoke(this, EventArgs.Empty);
		}

		#endregion
	}
}
