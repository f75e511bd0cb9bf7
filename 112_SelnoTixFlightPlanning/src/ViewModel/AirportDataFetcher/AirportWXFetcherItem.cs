/*
 * Fetches weather text for one airport on a BackgroundWorker and raises WXUpdated after each run.
 * Update starts the worker when it is idle. If a run is in progress, Update sets a flag under a
 * lock, and the completion handler then starts one follow-up run, so calls that arrive during a
 * run become a single rerun. DoWork gets a weather service from the factory, stores the reply in
 * WXText and records LastUpdated in UTC. If the fetch throws, DoWork logs the exception at debug
 * level and keeps the previous values.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.ComponentModel;
using SelnoTix.Foundation.ASWebServices;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.FlightPlanning.ViewModel.AirportDataFetcher
{
    public class AirportWXFetcherItem : IDisposable
    {
        private readonly BackgroundWorker m_BackgroundWorker;
        private readonly ASLog m_Log;
        private bool m_ShouldRunBackgroundWorkerProcessAgain;
        private readonly object m_BackgroundWorkerLock = new object();

        public AirportWXFetcherItem(IAirport airport, IUser user)
        {
            m_Log = ASLogManager.Instance.GetLogger(typeof(AirportWXFetcherItem));

            Airport = airport;
            User = user;

            m_BackgroundWorker = new BackgroundWorker();
            m_BackgroundWorker.DoWork += m_BackgroundWorker_DoWork;
            m_BackgroundWorker.RunWorkerCompleted += m_BackgroundWorker_RunWorkerCompleted;
        }

        /// <summary>
        /// WXUpdated fires after failed runs as well as successful ones. The worker has already
        /// left the busy state when this handler runs, so RunWorkerAsync can be called again here
        /// to serve a pending request.
        /// </summary>
        private void m_BackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            OnWXUpdated(null);

            lock (m_BackgroundWorkerLock)
            {
                if (m_ShouldRunBackgroundWorkerProcessAgain)
                {
                    m_ShouldRunBackgroundWorkerProcessAgain = false;
                    m_BackgroundWorker.RunWorkerAsync();
                }
            }
        }

        public event EventHandler WXUpdated;

        protected virtual void OnWXUpdated(EventArgs e)
        {
            var enumarator = WXUpdated;
            enumarator?.Invoke(this, e);
        }

        /// <summary>
        /// Runs on a worker thread. WXText is only replaced when GetWXText returns without
        /// throwing.
        /// </summary>
        private void m_BackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                WXText = GetWXText();
                LastUpdated = DateTime.UtcNow;
            }
            catch (Exception ex)
            {
                m_Log.DebugFormat("Exception occurred in BackgroundWorker DoWork Method: {0}", ex);
            }
        }

        /// <summary>
        /// For example, two Update calls during one fetch both set the flag, and the completion
        /// handler starts exactly one more fetch.
        /// </summary>
        public void Update()
        {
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

        public bool IsWXFetcherBusy
        {
            get
            {
                return m_BackgroundWorker.IsBusy;
            }
        }

        private string GetWXText()
        {
            string wxText = string.Empty;

            // The using block disposes the service even when GetWXForAptICAO throws, and the
            // exception then reaches DoWork's catch.
            using (var wxDataService = WebServiceFactoryFacade.GetWXDataService())
            {
                wxText = wxDataService.GetWXForAptICAO(User, Airport.Identifier);
            }
            return wxText;
        }

        public IAirport Airport { get; set; }
        public IUser User { get; set; }
        public string WXText { get; set; }
        /// <summary>
        /// Holds the UTC time of the last successful fetch, or DateTime.MinValue before the first
        /// one.
        /// </summary>
        public DateTime LastUpdated { get; private set; }

        /// <summary>
        /// Only the worker is disposed, and only when disposing is true.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_BackgroundWorker?.Dispose();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
