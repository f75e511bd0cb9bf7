/*
 * Fetches NOTAM text for one airport on a BackgroundWorker and raises NOTAMUpdated each time a run
 * finishes. Update starts the worker if it is idle. If a run is already going, Update sets a flag
 * under a lock, and the completion handler then starts one more run. DoWork stores the result in
 * NOTAMText and stamps LastUpdated in UTC. If the fetch throws, DoWork logs the exception and
 * leaves both values unchanged.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using System;
using System.ComponentModel;
using ASNotamData.Mediator;

namespace SelnoTix.FlightPlanning.ViewModel.AirportDataFetcher
{
    public class AirportNOTAMFetcherItem : IDisposable
    {
        private readonly BackgroundWorker m_BackgroundWorker;
        private readonly ASLog m_Log;
        /// <summary>
        /// Set by Update while a run is in progress and cleared by the completion handler when it
        /// starts the follow-up run.
        /// </summary>
        private bool m_ShouldRunBackgroundWorkerProcessAgain;
        private readonly object m_BackgroundWorkerLock = new object();

        public AirportNOTAMFetcherItem(IAirport airport, IUser user)
        {
            m_Log = ASLogManager.Instance.GetLogger(typeof(AirportNOTAMFetcherItem));

            Airport = airport;
            User = user;

            m_BackgroundWorker = new BackgroundWorker();
            m_BackgroundWorker.DoWork += m_BackgroundWorker_DoWork;
            m_BackgroundWorker.RunWorkerCompleted += m_BackgroundWorker_RunWorkerCompleted;
        }

        /// <summary>
        /// NOTAMUpdated is raised with null args even when DoWork caught an exception, so the event
        /// alone does not show whether the fetch succeeded. The worker is no longer busy when this
        /// handler runs, so RunWorkerAsync can restart it here.
        /// </summary>
        private void m_BackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            OnNOTAMUpdated(null);

            lock (m_BackgroundWorkerLock)
            {
                if (m_ShouldRunBackgroundWorkerProcessAgain)
                {
                    m_ShouldRunBackgroundWorkerProcessAgain = false;
                    m_BackgroundWorker.RunWorkerAsync();
                }
            }
        }

        public event EventHandler NOTAMUpdated;

        protected virtual void OnNOTAMUpdated(EventArgs e)
        {
            var enumarator = NOTAMUpdated;
            enumarator?.Invoke(this, e);
        }

        /// <summary>
        /// Runs on a worker thread, so NOTAMText and LastUpdated are written off the caller's
        /// thread.
        /// </summary>
        private void m_BackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                NOTAMText = GetNOTAMText();
                LastUpdated = DateTime.UtcNow;
            }
            catch (Exception ex)
            {
                m_Log.DebugFormat("Exception occurred in BackgroundWorker DoWork Method: {0}", ex);
            }
        }

        /// <summary>
        /// Requests that arrive during a run are merged. For example, three Update calls during one
        /// run set the flag three times, but the completion handler starts exactly one extra run.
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

        public bool IsNOTAMFetcherBusy
        {
            get
            {
                return m_BackgroundWorker.IsBusy;
            }
        }

        private string GetNOTAMText()
        {
                // The airport identifier is wrapped in a one-element array because the data
                // manager call takes a list of airports.
                string[] airports = { Airport.Identifier };
                return MNotamDataManager.Instance.GetNonFlightAirfieldNotams(
                    User, airports, true);
        }

        public IAirport Airport { get; set; }
        public IUser User { get; set; }
        public string NOTAMText { get; set; }
        /// <summary>
        /// Stays at DateTime.MinValue until the first successful fetch.
        /// </summary>
        public DateTime LastUpdated { get; private set; }

        /// <summary>
        /// Only the managed worker is released. With disposing false, nothing is done.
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
