/*
 * Keeps one process-wide list of recently used draft flights, at most ten newest-first entries,
 * persisted as XML under the roaming application-data folder. The singleton loads the cache once
 * when it is first built. Each AddOrReplaceRecentDraftFlight call moves or inserts an entry at the
 * front and rewrites the whole file. It then raises RecentDraftFlightsChanged so that views bound
 * to the ObservableCollection from GetRecentDraftFlights can refresh.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Runtime.Serialization;
using System.Xml;
using SelnoTix.Domain.DraftFlight.Entity;
using SelnoTix.Domain.ServiceInterfaces.Entity;

namespace SelnoTix.Domain.DraftFlight {

    public class MRecentDraftFlightManager {

        public event EventHandler RecentDraftFlightsChanged;

        private static readonly object syncLock = new object();
        /// <summary>
        /// volatile makes sure a thread that skips the lock in Instance sees a fully constructed
        /// manager.
        /// </summary>
        private static volatile MRecentDraftFlightManager instance = null;

        private ERecentDraftFlightCache dfCache;

        /// <summary>
        /// Builds a path such as
        /// AppData\Roaming\SelnoTix\PPS8\UserInterfaceConfiguration\RecentFlightsCache.xml and
        /// creates the folder if it is absent.
        /// </summary>
        private MRecentDraftFlightManager() {

            containingFolderPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                SelnoTixFolder,
                PPS8Folder,
                ContainingFolder);

            cachePath = Path.Combine(containingFolderPath, CacheName);

            if (!Directory.Exists(containingFolderPath)) {
                Directory.CreateDirectory(containingFolderPath);
            }

            if (File.Exists(cachePath)) {
                try {
                    using (XmlReader xmlReader = XmlReader.Create(cachePath)) {
                        var serializer =
                            new DataContractSerializer(typeof(ERecentDraftFlightCache));
                        dfCache = serializer.ReadObject(xmlReader) as ERecentDraftFlightCache;
                    }
                } catch (Exception) {
                    dfCache = new ERecentDraftFlightCache();
                }
            } else {
                dfCache = new ERecentDraftFlightCache();
            }
        }

        protected virtual void OnRecentDraftFlightsChanged(EventArgs e) {

            if (RecentDraftFlightsChanged != null) {
                RecentDraftFlightsChanged(this, e);
            }
        }

        /// <summary>
        /// If the cache failed to load as the right type, dfCache is null and this method neither
        /// updates nor saves anything.
        /// </summary>
        public void AddOrReplaceRecentDraftFlight(string filename, string fullPath, DraftFlightSource source) {

            if (dfCache != null && dfCache.RecentDraftFlights != null) {

                ERecentDraftFlightItem item = CreateRecentDraftFlightItem(filename, fullPath, source);

                // Contains compares items by ERecentDraftFlightItem's own equality. A match is
                // removed so that it reappears at the front instead of twice.
                if (dfCache.RecentDraftFlights.Contains(item)) {
                    dfCache.RecentDraftFlights.Remove(item);
                }
                else if (dfCache.RecentDraftFlights.Count == MaxItems) {
                    dfCache.RecentDraftFlights.RemoveAt(MaxItems - 1);
                }

                dfCache.RecentDraftFlights.Insert(0, item);

                // The folder is checked again because it may have been deleted since the
                // constructor ran.
                if (!Directory.Exists(containingFolderPath)) {
                    Directory.CreateDirectory(containingFolderPath);
                }

                // XmlWriter.Create overwrites the file, so the whole list is rewritten on each
                // change.
                using (XmlWriter xmlWriter = XmlWriter.Create(cachePath)) {
                    var serializer =
                        new DataContractSerializer(typeof(ERecentDraftFlightCache));
                    serializer.WriteObject(xmlWriter, dfCache);
                }

                OnRecentDraftFlightsChanged(EventArgs.Empty);
            }
        }

        public ObservableCollection<ERecentDraftFlightItem> GetRecentDraftFlights() {
            return dfCache.RecentDraftFlights;
        }

        /// <summary>
        /// Double-checked locking builds the instance at most once while skipping the lock after
        /// that.
        /// </summary>
        public static MRecentDraftFlightManager Instance {
            get {
                if (instance == null) {
                    lock (syncLock) {
                        if (instance == null) {
                            instance = new MRecentDraftFlightManager();
                        }
                    }
                }

                return instance;
            }
        }

        private const int MaxItems = 10;
        private readonly string cachePath;
        private readonly string containingFolderPath;

        private ERecentDraftFlightItem CreateRecentDraftFlightItem(string filename,
                                                                     string fullPath,
                                                                     DraftFlightSource source) {
            return new ERecentDraftFlightItem {
                Filename = filename,
                FullPath = fullPath,
                Source = source
            };
        }

        #region Persistence Variables

        // This referes to the root directory where all of the application's data goes
        private const string SelnoTixFolder = "SelnoTix";

        // This referes to the PPS folder overall for 7 and 8
        private const string PPS8Folder = "PPS8";

        // This refers to the containing folder for the UI configuration files which always have the same name.
        private const string ContainingFolder = "UserInterfaceConfiguration";

        // This refers to the file where the cache items are stored
        private const string CacheName = "RecentFlightsCache.xml";

        #endregion
    }
}
