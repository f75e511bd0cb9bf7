/*
 * Keeps one NOTAM item per airport identifier and refreshes the stale ones on a BackgroundWorker.
 * The item dictionary and logger are static, so every fetcher instance in the process sees and
 * updates the same items, while each instance owns its own worker, refresh interval and rerun
 * flag. AddAirport stores an item and subscribes to it, and UpdateAll or UpdateAirportsInList
 * start the worker, which calls Update on each item older than the interval. NOTAMUpdated is
 * either relayed from an item or raised once on completion when the run updated nothing. Requests
 * made while the worker runs collapse into one rerun.
 */
using System;
using System.Linq;
using System.Collections.Concurrent;
using System.ComponentModel;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;

using SelnoTix.Utility.ASErrorHandling;
using System.Text;

namespace SelnoTix.FlightPlanning.ViewModel.AirportDataFetcher
{
    public class AirportNOTAMFetcher : IDisposable
    {
        #region Private Fields
        /// <summary>
        /// Keyed by airport Identifier; nothing here removes entries, so the first item added for
        /// an identifier stays for the life of the process.
        /// </summary>
        static readonly ConcurrentDictionary<string, AirportNOTAMFetcherItem> m_Airports;
        readonly BackgroundWorker m_BackgroundWorker;

        /// <summary>
        /// Tells the completion handler whether it must raise NOTAMUpdated itself, which it does
        /// only when no item was updated in the run.
        /// </summary>
        bool m_ShouldRaiseUpdatedEvent;

        readonly object m_BackgroundWorkerLock = new object();

        static readonly ASLog m_Log;

        bool m_ShouldRunBackgroundWorkerProcessAgain;
        #endregion Private Fields

        #region Constructors
        static AirportNOTAMFetcher()
        {
            m_Airports = new ConcurrentDictionary<string, AirportNOTAMFetcherItem>();
            m_Log = ASLogManager.Instance.GetLogger(typeof(AirportNOTAMFetcher));
        }

        public AirportNOTAMFetcher()
        {
            m_BackgroundWorker = new BackgroundWorker();
            m_BackgroundWorker.DoWork += m_BackgroundWorker_DoWork;
            m_BackgroundWorker.RunWorkerCompleted += m_BackgroundWorker_RunWorkerCompleted;
        }
        #endregion Constructors

        #region Event Handlers
        /// <summary>
        /// Relays an item's event as this fetcher's own; only items added through this instance
        /// carry this handler.
        /// </summary>
        void AirportNOTAMFetcherItem_NOTAMUpdated(object sender, EventArgs e)
        {
            OnNOTAMUpdated(null);
        }
        #endregion Event Handlers

        #region Public Methods
        public void AddAirport(IAirport airport)
        {
            if (airport == null)
                return;

            // A duplicate identifier is ignored, so the stored item keeps the User it was given
            // when first added, possibly by another instance.
            if (!m_Airports.ContainsKey(airport.Identifier))
            {
                m_Log.DebugFormat("Adding airport: {0}", airport.Identifier);
                var item = new AirportNOTAMFetcherItem(airport, this.User);
                item.NOTAMUpdated += AirportNOTAMFetcherItem_NOTAMUpdated;
                m_Airports.TryAdd(airport.Identifier, item);
            }
        }

        public void UpdateAll()
        {
            m_Log.Debug("Updating NOTAMs for all airports");

            // While a run is in progress the request only marks a rerun, which the completion
            // handler starts without an airport list.
            if (m_BackgroundWorker.IsBusy)
            {
                m_Log.Debug("m_BackgroundWorker is busy - waiting");

                lock (m_BackgroundWorkerLock)
                {
                    m_ShouldRunBackgroundWorkerProcessAgain = true;
                }

                return;
            }

            m_Log.Debug("Running m_BackgroundWorker async");

            m_BackgroundWorker.RunWorkerAsync();
        }

        public void UpdateAirportsInList(IEnumerable<IAirport> airportList)
        {
            m_Log.Debug("Updating NOTAMs for airports");

            if (m_BackgroundWorker.IsBusy)
            {
                m_Log.Debug("m_BackgroundWorker is busy - waiting");

                lock (m_BackgroundWorkerLock)
                {
                    m_ShouldRunBackgroundWorkerProcessAgain = true;
                }

                return;
            }

            m_Log.Debug("Running m_BackgroundWorker async");

            m_BackgroundWorker.RunWorkerAsync(airportList);
        }

        public bool IsBusy
        {
            get 
            {
                // Reports busy when any stored item, including items added by other instances, is
                // fetching, and otherwise falls back to this instance's worker.
                if (m_Airports.Values.Any(airport => airport.IsNOTAMFetcherBusy))
                {
                    m_Log.Debug("airport.IsNOTAMFetcherBusy == true");
                    return true;
                }
                return m_BackgroundWorker.IsBusy;
            }
        }

        public event EventHandler NOTAMUpdated;

        public IUser User { get; set; }

        /// <summary>
        /// Minutes an item's NOTAMs stay fresh; left at 0, every item last updated in the past is
        /// refreshed on each run.
        /// </summary>
        public int NOTAMRefreshIntervalMinutes { get; set; }
        #endregion Public Methods

        #region Protected Methods
        protected virtual void OnNOTAMUpdated(EventArgs e)
        {
            NOTAMUpdated?.Invoke(this, e);
        }

        private void m_BackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            doUpdateAirports();
        }

        private void doUpdateAirports()
        {
            try
            {
                // Each run starts assuming no item will be refreshed, so that in that case the
                // completion handler raises one event.
                m_ShouldRaiseUpdatedEvent = true;

                foreach (var ad in m_Airports.Values)
                {
                    m_Log.DebugFormat("Check if NOTAMs for {0} should be updated", ad.Airport.Identifier);
                    if (ShouldNOTAMBeUpdated(ad.LastUpdated))
                    {
                        m_Log.DebugFormat("Updating NOTAMs for {0}", ad.Airport.Identifier);
                        m_ShouldRaiseUpdatedEvent = false; // Update will raise event
                        ad.Update();
                    }
                }
            }
            catch(Exception ex)
            {
                // Only a debug entry is written; items after the failing one are skipped this time
                // and the flag keeps whatever value it had.
                m_Log.DebugFormat("Exception occurred in Background Worker DoWork method {0}", ex);
            }
        }

        /// <summary>
        /// Raised through the synchronization context captured by RunWorkerAsync, so a run started
        /// on the UI thread finishes here on the UI thread.
        /// </summary>
        void m_BackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (m_ShouldRaiseUpdatedEvent)
            {
                m_Log.Debug("Raising NOTAM updated event");
                OnNOTAMUpdated(null);
            }

            lock (m_BackgroundWorkerLock)
            {
                // The worker no longer counts as busy when this handler runs, so a pending rerun
                // can start straight away; clearing the flag first stops it repeating.
                if (m_ShouldRunBackgroundWorkerProcessAgain)
                {
                    m_ShouldRunBackgroundWorkerProcessAgain = false;
                    m_BackgroundWorker.RunWorkerAsync();
                }
            }
        }

        private bool ShouldNOTAMBeUpdated(DateTime lastUpdated)
        {
            // An item is fresh if it was updated after now minus the interval, in UTC. With 30
            // minutes at 12:00 the cutoff is 11:30, so an item from 11:45 is skipped and one from
            // 11:20 is refreshed.
            if (DateTime.UtcNow.AddMinutes(-NOTAMRefreshIntervalMinutes) < lastUpdated)
                return false;

            return true;
        }

        public string GetNOTAMTextForAllAirports()
        {
            m_Log.Debug("Getting NOTAM Text for all airports");

            var sb = new StringBuilder();

            foreach(var item in m_Airports.Values)
            {
                // Entries are joined by one newline with identifier and text on separate lines,
                // giving AAAA, newline, its text, newline, BBBB, newline, its text; a null text
                // adds nothing after the identifier.
                if(sb.Length == 0)
                    sb.AppendFormat("{0}{1}{2}", item.Airport.Identifier, Environment.NewLine, item.NOTAMText);
                else
                    sb.AppendFormat("{0}{1}{0}{2}", Environment.NewLine, item.Airport.Identifier, item.NOTAMText);
            }

            return sb.ToString();
        }

        public string GetNOTAMTextForAirportList(IEnumerable<IAirport> airportList)
        {
            m_Log.Debug("Getting NOTAM Text for a list of airports");

            var sb = new StringBuilder();

            // Keeps the caller's order and duplicates, skips identifiers that have no stored item,
            // and scans all stored items for each candidate.
            foreach(var item in airportList.Where(a => m_Airports.Values.Any(ad => ad.Airport.Identifier == a.Identifier)))
            {
                var notamText = m_Airports[item.Identifier].NOTAMText;
                if (sb.Length == 0)
                    sb.AppendFormat("{0}{1}{2}", item.Identifier, Environment.NewLine, notamText);
                else
                    sb.AppendFormat("{0}{1}{0}{2}", Environment.NewLine, item.Identifier, notamText);
            }

            return sb.ToString();
        }

        #region IDisposable Support
        /// <summary>
        /// The worker is disposed and this instance's item subscriptions are removed; the static
        /// items are still held.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if(disposing)
            {
                m_BackgroundWorker?.Dispose();
                foreach (var item in m_Airports.Values)
                    item.NOTAMUpdated -= AirportNOTAMFetcherItem_NOTAMUpdated;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion IDisposable Support
        #endregion Protected Methods
    }
}
