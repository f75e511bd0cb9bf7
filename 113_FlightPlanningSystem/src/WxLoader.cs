/*
 * Refreshes the airport weather list in the background through AirportWeatherManager and reports
 * failures through ASLogManager. Callers get no result or completion signal, and each call starts
 * its own worker.
 */
using SelnoTix.Domain.Airport;
using SelnoTix.Utility.ASErrorHandling;
using ASConfiguration;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media.TextFormatting;



namespace FlightPlanningSystem
{
    public static class WxLoader
    {
        #region Methods

        /// <summary>
        /// Returns at once; the weather update runs on a pool thread and its exceptions are
        /// logged when it completes, as are those from starting it.
        /// </summary>
        public static void AsyncLoad()
        {
            try
            {
                var user = EApplication.DefaultUserInstance.User;
                var loaderThread = new BackgroundWorker();
                loaderThread.DoWork += new DoWorkEventHandler((object o, DoWorkEventArgs e) => {
                    AirportWeatherManager.GetInstance().UpdateAirportWXList();
                });
                loaderThread.RunWorkerCompleted += new RunWorkerCompletedEventHandler((object o, RunWorkerCompletedEventArgs e) => {
                    // e.Error holds any exception thrown in DoWork; BackgroundWorker does not
                    // rethrow it, so without this check a failed update would pass unnoticed.
                    if (e.Error != null)
                        ASLogManager.Instance.GetLogger(typeof (WxLoader)).CriticalError("Weather update in WxLoader resulted in a critical error", e.Error);
                });
                // No reference to the worker is kept, so overlapping calls can run several updates
                // at the same time.
                loaderThread.RunWorkerAsync();
            }
            catch (Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof (WxLoader)).CriticalError("AsyncLoad in WxLoader resulted in a critical error", exception);
            }
        }
        #endregion
    }
}
