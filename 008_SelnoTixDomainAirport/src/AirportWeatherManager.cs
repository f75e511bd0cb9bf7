/*
 * Keeps an in-memory table of METAR, TAF and LTA text per four-character airport identifier and
 * refreshes it in the background. The first GetInstance call starts a thread that calls
 * UpdateAirportWXList every WXDataUpdateInterval minutes (default 5), and it also starts one fetch
 * at once. Each update runs a BackgroundWorker: DoWork fetches the three texts and builds a new
 * dictionary, and the completion handler swaps that dictionary in, notifies observers of
 * NewWXDataAvailable on success and raises WXDataLoaded. Readers take the current dictionary
 * reference without locking, and NOTAM lookups are passed on to MNotamDataManager.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.IO;
using System.Threading;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.WX_NOTAM_Fetcher;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using ASNotamData.Mediator;

namespace SelnoTix.Domain.Airport
{
    public class AirportWeatherManager : ASSubject
    {

        #region Singleton
        /// <summary>
        /// Created on the first GetInstance call; its constructor starts the update thread and the
        /// first fetch.
        /// </summary>
        private static AirportWeatherManager _instance = null;

        /// <summary>
        /// Current table, keyed by four-character identifier. The completion handler replaces it as
        /// a whole and never edits it in place, so a reader that copies the reference sees one
        /// consistent snapshot. It is null until a fetch delivers data and becomes null again when
        /// a fetch returns no data.
        /// </summary>
        private Dictionary<string, EAirportWX> m_AirportWXList;
        private ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(AirportWeatherManager));

        /// <summary>
        /// Created on the first update and reused afterwards; IsBusy stops a second run from
        /// starting while one is still fetching.
        /// </summary>
        private BackgroundWorker m_WXBackgroundWorker;

        private AirportWeatherManager()
        {
            InitializeAirportWeatherUpdateThread();
        }

        public static AirportWeatherManager GetInstance()
        {
            if (_instance == null)
            {
                _instance = new AirportWeatherManager();
            }

            return _instance;
        }

        #endregion

        #region public
        /// <summary>
        /// Starts a fetch unless one is already running; a call made while the worker is busy is
        /// dropped, not queued. The lock makes the create-and-check step atomic between the timer
        /// thread and other callers.
        /// </summary>
        public void UpdateAirportWXList()
        {
            lock (AirportWXLock)
            {
                if (m_WXBackgroundWorker == null)
                {
                    m_WXBackgroundWorker = new BackgroundWorker();
                    m_WXBackgroundWorker.DoWork += m_WXBackgroundWorker_DoWork;
                    m_WXBackgroundWorker.RunWorkerCompleted += m_WXBackgroundWorker_RunWorkerCompleted;
                }

                if (!m_WXBackgroundWorker.IsBusy)
                {
                    m_WXBackgroundWorker.RunWorkerAsync();
                }
            }
        }
        #endregion

        #region Airport Weather Data

        /// <summary>
        /// Exact, case-sensitive dictionary lookup. Returns null for a null or empty identifier,
        /// when no table has been loaded yet, or when the airport is unknown.
        /// </summary>
        public EAirportWX GetWXForAirportICAO(string airportICAOIdentifier)
        {
            EAirportWX wx = null;

            if (String.IsNullOrEmpty(airportICAOIdentifier))
            {
                return wx;
            }

            // Reads the field once, so a swap by the completion handler between the checks below
            // cannot change which table is used.
            var airportWXList = this.m_AirportWXList;
            if (airportWXList == null)
            {
                return wx;
            }

            if (airportWXList.ContainsKey(airportICAOIdentifier))
            {
                wx = airportWXList[airportICAOIdentifier];
            }

            return wx;
        }

        /// <summary>
        /// Wraps the single identifier in an array because the NOTAM manager takes a set of
        /// airfields; its result string is returned unchanged.
        /// </summary>
        public string GetNotamForAirport(IUser user, string airportICAOIdentifier)
        {
            var a = new string[] { airportICAOIdentifier };

            var notams = MNotamDataManager.Instance.GetNonFlightAirfieldNotams(user, a, true);
            return notams;
        }

        #endregion

        /// <summary>
        /// Guards the worker's creation and start, and the table swap after a successful fetch.
        /// </summary>
        object AirportWXLock = new Object();



        /// <summary>
        /// Static event token shared by every instance. It is registered with the subject in
        /// InitializeAirportWeatherUpdateThread and sent to observers after each successful table
        /// swap.
        /// </summary>
        public static ASEvent NewWXDataAvailable = new ASEvent("AirportWeatherManager::WeatherDataAvailable");




        /// <summary>
        /// Raised at the end of every completion, whether the fetch produced data, no data or an
        /// error, so listeners can stop waiting.
        /// </summary>
        public event EventHandler WXDataLoaded;
        void RaiseWxDataLoaded(EventArgs e)
        {
            // Copies the delegate so that an unsubscribe on another thread between the null check
            // and the call cannot cause a null invocation.
            var handler = this.WXDataLoaded;
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// Runs on a worker thread. The result is the new dictionary, or null if any of the three
        /// fetches returned null, or an AirportWeatherManagerException wrapping anything thrown.
        /// The completion handler tells these three cases apart by type.
        /// </summary>
        void m_WXBackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                //Get data
                string metarText = WX_NOTAM_Fetcher.GetAllMetars();
                string tafText = WX_NOTAM_Fetcher.GetAllTafs();
                string ltaText = WX_NOTAM_Fetcher.GetAllLtas();
                // All three texts are required; a single missing source discards the whole update.
                if ((metarText == null) || (tafText == null) || (ltaText == null))
                {
                    e.Result = null;
                    return;
                }

                var airportWXDict = new Dictionary<string, EAirportWX>();

                //Enter METARs
                var sr = new StringReader(metarText);

                // Each line is expected as a four-character identifier, a semicolon, then the
                // text. For example, "ABCD;some text" gives identifier "ABCD" and text "some
                // text". Lines with nothing after the semicolon, or with the semicolon elsewhere,
                // are skipped.
                string str = sr.ReadLine();
                while (str != null)
                {
                    // Check if airport identifier is listed
                    if (str.Length > 5 && str.IndexOf(";") == 4)
                    {
                        //Get Identifier
                        string identifier = String.Intern(str.Substring(0, 4));
                        string metar = str.Substring(5);

                        var wx = new EAirportWX(identifier, metar, "", "");
                        // Add throws on a duplicate identifier within the METAR text, and the
                        // catch below turns that into a failed fetch for the whole update.
                        airportWXDict.Add(wx.Identifier, wx);
                    }
                    str = sr.ReadLine();
                }

                //Enter TAFs

                sr = new StringReader(tafText);

                str = sr.ReadLine();
                while (str != null)
                {
                    // Check if airport identifier is listed
                    if (str.Length > 5 && str.IndexOf(";") == 4)
                    {
                        //Get Identifier
                        string identifier = String.Intern(str.Substring(0, 4));
                        string taf = str.Substring(5);

                        // TAF lines (and LTA lines below) merge into an existing entry or create
                        // one with the other texts empty. A repeated identifier here overwrites
                        // the earlier text instead of throwing.
                        if (airportWXDict.ContainsKey(identifier))
                        {
							var wx = airportWXDict[identifier];
							wx.TafText = taf;
                        }
                        else
                        {
                            var wx = new EAirportWX(identifier, "", taf, "");
                            airportWXDict.Add(identifier, wx);
                        }
                    }
                    str = sr.ReadLine();
                }

                //Enter LTAs

                sr = new StringReader(ltaText);

                str = sr.ReadLine();
                while (str != null)
                {
                    // Check if airport identifier is listed
                    if (str.Length > 5 && str.IndexOf(";") == 4)
                    {
                        //Get Identifier
                        string identifier = String.Intern(str.Substring(0, 4));
                        string lta = str.Substring(5);

                        if (airportWXDict.ContainsKey(identifier))
                        {
                            var wx = airportWXDict[identifier];
                            wx.LtaText = lta;
                        }
                        else
                        {
                            var wx = new EAirportWX(identifier, "", "", lta);
                            airportWXDict.Add(identifier, wx);
                        }
                    }

                    str = sr.ReadLine();
                }

                e.Result = airportWXDict;
            }
            catch (Exception x)
            {
                // The failure is returned as the result rather than thrown, so that
                // RunWorkerCompleted receives it in e.Result.
                var exW = new ASLegacyException(x);
                string message = ExceptionStrings.ERR_FETCHING_WX_DATA;
                e.Result = new AirportWeatherManagerException(message, exW);
            }
        }

        void m_WXBackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // No data: the table becomes null, so later lookups return null, and an informational
            // message is shown; observers are not notified.
            if (e.Result == null)
            {
                m_AirportWXList = (Dictionary<string, EAirportWX>)e.Result;
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Normal,
                                                          Resources.INFO_WX_DATA_COULD_NOT_BE_DOWNLAODED);
            }
            else if (e.Result is Dictionary<string, EAirportWX>)
            {
                // Swap and notification happen under the same lock that guards starting the
                // worker.
                lock (AirportWXLock)
                {
                    this.m_AirportWXList = (Dictionary<string, EAirportWX>)e.Result;
                    //fire event that new Update ist posibbile
                    this.NotifyObservers(NewWXDataAvailable, null);
                }
            }
            else if (e.Result.GetType() == typeof(AirportWeatherManagerException))
            {
               // On a fetch error the table becomes empty rather than null. Lookups still return
               // null, but the previous data is discarded.
               this.m_AirportWXList = new Dictionary<string,EAirportWX>();
                m_logger.Warning(ExceptionStrings.ERR_FETCHING_WX_DATA, (AirportWeatherManagerException)e.Result);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning,
                                                          Resources.WARN_ERROR_FETCHING_WX_DATA);
            }

            this.RaiseWxDataLoaded(System.EventArgs.Empty);
        }

        /// <summary>
        /// Called once from the private constructor. It starts the periodic refresh thread,
        /// registers the event with the subject and starts the first fetch.
        /// </summary>
        private void InitializeAirportWeatherUpdateThread()
        {
            var weatherUpdateThread = new Thread(() =>
                                                     {
                                                         string wxDataUpdateInterval = ConfigurationManager.AppSettings["WXDataUpdateInterval"];
                                                         // Interval in minutes. A missing, blank or
                                                         // non-numeric setting falls back to 5; the reset is
                                                         // needed because TryParse sets the out value to 0 on
                                                         // failure. A value that parses is used as is.
                                                         int updateInterval = 5;
                                                         if (!String.IsNullOrWhiteSpace(wxDataUpdateInterval))
                                                         {
                                                             if (!int.TryParse(wxDataUpdateInterval, out updateInterval))
                                                             {
                                                                 updateInterval = 5;
                                                             }
                                                         }

                                                         while (true)
                                                         {
                                                             // Sleeps before fetching, because the constructor
                                                             // already starts the initial fetch.
                                                             Thread.Sleep(TimeSpan.FromMinutes(updateInterval));

                                                             try
                                                             {
                                                                 UpdateAirportWXList();
                                                             }
                                                             catch (Exception ex)
                                                             {
                                                                 // Logged and swallowed so the loop keeps running.
                                                                 this.m_logger.CriticalError("Error when updating airport WX data", ex);
                                                             }
                                                         }
                                                     }) { Name = "WXUpdaterThread" + Guid.NewGuid().ToString(), IsBackground = true };

            // Marked as a background thread so it does not keep the process alive at exit; the
            // Guid makes each thread name unique.
            weatherUpdateThread.Start();

            // Registered before the first fetch is started below, so the first successful swap has
            // a registered event to send.
            this.RegisterEvent(NewWXDataAvailable);

            UpdateAirportWXList();
        }
    }
}
