/*
 * Refreshes weather text the same way the NOTAM fetcher refreshes NOTAMs. A process-wide
 * dictionary holds one item per airport identifier, and each instance's BackgroundWorker updates
 * the items older than WXRefreshIntervalMinutes. Here a list passed to UpdateAirportsInList limits
 * the run to stored items with matching identifiers, while UpdateAll and any queued rerun cover
 * every item. WXUpdated is either relayed from an item that updated or raised once by the
 * completion handler when nothing did.
 */
using System;
using System.Linq;
using System.Collections.Concurrent;
using System.ComponentModel;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;
using SelnoTix.Utility.ASErrorHandling;
using System.Text;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.FlightPlanning.ViewModel.AirportDataFetcher
{
    public class AirportWXFetcher : IDisposable
    {
        #region Private Fields
        /// <summary>
        /// Because this is static, items added by one fetcher are checked, updated and reported by
        /// every other fetcher.
        /// </summary>
        static readonly ConcurrentDictionary<string, AirportWXFetcherItem> m_Airports;
        readonly BackgroundWorker m_BackgroundWorker;

        /// <summary>
        /// Cleared during a run as soon as any item is updated, since that item's own event is
        /// relayed instead.
        /// </summary>
        bool m_ShouldRaiseUpdatedEvent;

        readonly object m_BackgroundWorkerLock = new object();

        static readonly ASLog m_Log;

        bool m_ShouldRunBackgroundWorkerProcessAgain;
        #endregion Private Fields

        #region Constructors
        static AirportWXFetcher()
        {
            m_Airports = new ConcurrentDictionary<string, AirportWXFetcherItem>();
            m_Log = ASLogManager.Instance.GetLogger(typeof(AirportWXFetcher));
        }

        public AirportWXFetcher()
        {
            m_BackgroundWorker = new BackgroundWorker();
            m_BackgroundWorker.DoWork += m_BackgroundWorker_DoWork;
            m_BackgroundWorker.RunWorkerCompleted += m_BackgroundWorker_RunWorkerCompleted;
        }
        #endregion Constructors

        #region Event Handlers
        void AirportWXFetcherItem_WXUpdated(object sender, EventArgs e)
        {
            OnWXUpdated(null);
        }
        #endregion Event Handlers

        #region Public Methods
        public void AddAirport(IAirport airport)
        {
            if (airport == null)
                return;

            // Only a new identifier creates an item, and that item captures the User this instance
            // holds at that moment.
            if (!m_Airports.ContainsKey(airport.Identifier))
            {
                m_Log.DebugFormat("Adding airport: {0}", airport.Identifier);
                var item = new AirportWXFetcherItem(airport, this.User);
                item.WXUpdated += AirportWXFetcherItem_WXUpdated;
                m_Airports.TryAdd(airport.Identifier, item);
            }
        }

        public void UpdateAll()
        {
            m_Log.Debug("Updating WX for all airports");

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
            m_Log.Debug("Updating WX for airports");

            // When the worker is busy the list is not kept: the queued rerun starts with no
            // argument and so checks every stored item.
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
                // If any stored item is fetching, from any instance, this reports busy before the
                // worker state is consulted.
                if (m_Airports.Values.Any(airport => airport.IsWXFetcherBusy))
                {
                    m_Log.Debug("airport.IsWXFetcherBusy == true");
                    return true;
                }
                return m_BackgroundWorker.IsBusy;
            }
        }

        public event EventHandler WXUpdated;

        public IUser User { get; set; }

        /// <summary>
        /// At zero, the default, every item whose last update lies in the past is due on each run.
        /// </summary>
        public int WXRefreshIntervalMinutes { get; set; }
        #endregion Public Methods

        #region Protected Methods
        protected virtual void OnWXUpdated(EventArgs e)
        {
            WXUpdated?.Invoke(this, e);
        }

        private void m_BackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            doUpdateAirports(e);
        }

        private void doUpdateAirports(DoWorkEventArgs e)
        {
            try
            {
                m_ShouldRaiseUpdatedEvent = true;

                // Null when the run was started by UpdateAll or a rerun, which selects all items.
                var airportList = e.Argument as IEnumerable<IAirport>;

                // The filter is lazy and runs while the loop iterates, scanning the list once per
                // stored item. With AAAA and BBBB stored and a list of BBBB and CCCC, only BBBB is
                // checked; CCCC is never added here.
                var accumulatedItems = airportList != null ? m_Airports.Values.Where(a => airportList.Any(i => a.Airport.Identifier == i.Identifier)) : m_Airports.Values;

                foreach (var ad in accumulatedItems)
                {
                    m_Log.DebugFormat("Check if WX for {0} should be updated", ad.Airport.Identifier);
                    if (ShouldWXBeUpdated(ad.LastUpdated))
                    {
                        m_Log.DebugFormat("Updating WX for {0}", ad.Airport.Identifier);
                        m_ShouldRaiseUpdatedEvent = false; // Update will raise event
                        ad.Update();
                    }
                }
            }
            catch (Exception ex)
            {
                // Only a debug entry is written; the remaining items are skipped and the event
                // decision uses the flag as it stood.
                m_Log.DebugFormat("Exception occurred in Background Worker DoWork method {0}", ex);
            }
        }

        /// <summary>
        /// Runs through the synchronization context that RunWorkerAsync captured, so calls started
        /// on a UI thread complete there.
        /// </summary>
        void m_BackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (m_ShouldRaiseUpdatedEvent)
            {
                m_Log.Debug("Raising WX updated event");
                OnWXUpdated(null);
            }

            lock (m_BackgroundWorkerLock)
            {
                // The worker already counts as idle here, so restarting is allowed; the flag is
                // cleared first so the rerun is not repeated.
                if (m_ShouldRunBackgroundWorkerProcessAgain)
                {
                    m_ShouldRunBackgroundWorkerProcessAgain = false;
                    m_BackgroundWorker.RunWorkerAsync();
                }
            }
        }

        private bool ShouldWXBeUpdated(DateTime lastUpdated)
        {
            // An item is due when lastUpdated is at or before now minus the interval, in UTC. With
            // 15 minutes at 08:00 the cutoff is 07:45, so 07:50 is skipped and 07:40 is refreshed.
            if (DateTime.UtcNow.AddMinutes(-WXRefreshIntervalMinutes) < lastUpdated)
                return false;

            return true;
        }

        public string GetWXTextForAllAirports()
        {
            m_Log.Debug("Getting WX Text for all airports");

            var sb = new StringBuilder();

            foreach (var item in m_Airports.Values)
            {
                // The first entry has no leading newline and later ones start with one, so
                // identifiers and texts fall on alternating lines.
                if (sb.Length == 0)
                    sb.AppendFormat("{0}{1}{2}", item.Airport.Identifier, Environment.NewLine, item.WXText);
                else
                    sb.AppendFormat("{0}{1}{0}{2}", Environment.NewLine, item.Airport.Identifier, item.WXText);
            }

            return sb.ToString();
        }

        public string GetWXTextForAirportList(IEnumerable<IAirport> airportList)
        {
            m_Log.Debug("Getting WX Text for a list of airports");

            var sb = new StringBuilder();

            // Output follows the caller's list order; identifiers without a stored item are
            // dropped and repeated ones appear twice.
            foreach (var item in airportList.Where(a => m_Airports.Values.Any(ad => ad.Airport.Identifier == a.Identifier)))
            {
                var wxText = m_Airports[item.Identifier].WXText;
                if (sb.Length == 0)
                    sb.AppendFormat("{0}{1}{2}", item.Identifier, Environment.NewLine, wxText);
                else
                    sb.AppendFormat("{0}{1}{0}{2}", Environment.NewLine, item.Identifier, wxText);
            }

            return sb.ToString();
        }

        #region IDisposable Support
        protected virtual void Dispose(bool disposing)
        {
            if(disposing)
            {
                m_BackgroundWorker?.Dispose();
                // Removes this instance's handler from every shared item; the items stay stored
                // and keep updating for other instances.
                foreach (var item in m_Airports.Values)
                    item.WXUpdated -= AirportWXFetcherItem_WXUpdated;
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
