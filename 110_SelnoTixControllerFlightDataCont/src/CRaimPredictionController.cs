/*
 * Produces a RAIM prediction PDF for the flight held by a CFlightDataController and remembers
 * where the last one was written. The constructor subscribes to the flight controller's
 * CalculationEnded event, and that handler clears the remembered path so a later reuse request
 * generates a new file. GetRaimPrediction runs under one lock: it builds a request from the flight
 * controller's data, asks the prediction manager for the result, and hands the PDF bytes to
 * SavePdfFile. SavePdfFile writes the bytes into the user's output folder and records the path.
 * Failures are logged and returned as null.
 */
using ASConfiguration;
using ASRaimPrediction.Entity;
using ASRaimPrediction.Mediator;
using SelnoTix.Utility.ASErrorHandling;
using Exception = System.Exception;
using System.IO;
using SelnoTix.NavigationDatabase.Interfaces;
using ASObserverPattern = SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// This class attaches itself to the flightdatacontroller, and calculates raim prediction when the user request calculations to be made.
    /// </summary>
    public class CRaimPredictionController
    {
        private readonly CFlightDataController m_FlightController;
        /// <summary>
        /// Path of the last PDF written by SavePdfFile; null before the first write and again after
        /// each CalculationEnded event.
        /// </summary>
        private string m_CreatedPdf;
        /// <summary>
        /// Serialises whole generations so concurrent calls cannot overlap file writes or race on
        /// m_CreatedPdf.
        /// </summary>
        private object m_Lock = new object();


        public CRaimPredictionController(CFlightDataController flightController)
        {
            m_FlightController = flightController;
            // The enabled check runs only once, here; if prediction is disabled at construction,
            // the handler is never attached and the cached path is never cleared by later
            // calculations.
            if (RaimPredictionEnabled())
            {
                m_FlightController.CalculationEnded += flightController_CalculationEnded;
            }
        }

        private void flightController_CalculationEnded(object sender, System.EventArgs e)
        {
            m_CreatedPdf = null;
        }

        /// <summary>
        /// This member generates the raim prediction, does NOT throw, if something goes wrong null is returned
        /// </summary>
        /// <param name="reuseExisting">set this to true to get the RaimPrediction earlier generated, if any, without recalculating the prediction</param>
        /// <returns>the filepath for the raim prediction file</returns>
        public string GetRaimPrediction(bool reuseExisting=false)
        {
            lock (m_Lock)
            {
                try
                {
                    // Reuse returns the cached path as is, without checking that the file still
                    // exists on disk.
                    if (reuseExisting && !string.IsNullOrEmpty(m_CreatedPdf))
                    {
                        return m_CreatedPdf;
                    }

                    // When prediction is disabled, null is returned without any log entry.
                    if (RaimPredictionEnabled())
                    {
                        //Create a raim prediction request
                        ERaimPredictionRequest request = new ERaimPredictionRequest(
                            m_FlightController.User,
                            m_FlightController.GetAircraftRaimSettings(),
                            m_FlightController.ATCCallsign,
                            m_FlightController.Aircraft.TailNumber,
                            m_FlightController.FlightLog,
                            m_FlightController.ALT1,
                            m_FlightController.ALT2);

                        var prediction = MRaimPredictionManager.Instance(m_FlightController.User).GetRaimPrediction(request);

                        if (prediction.Succeeded)
                        {
                            // The name holds both airport identifiers, the departure time as
                            // day-of-month, hour and minute, and the current UTC time to the
                            // second.
                            return
                                SavePdfFile(prediction.Pdf,
                                            string.Format("Raim Prediction {0} - {1} {2} ({3}).pdf",
                                                          m_FlightController.FlightSpec.DepartureAirport.Identifier,
                                                          m_FlightController.FlightSpec.DestinationAirport.Identifier,
                                                          m_FlightController.FlightSpec.DepartureTime.ToString(("ddHHmm")),
                                                          System.DateTime.UtcNow.ToString("yyMMdd HHmmss")));
                        }
                        // Reached only when the manager reports the prediction did not succeed.
                        ASLogManager.Instance.GetLogger(typeof(ASObserverPattern.ASSubject)).CriticalError("Raim Prediction failed");
                        return null;
                    }
                    return null;
                }
                catch (Exception ex)
                {
                    // Catches everything, including errors from the file writing, so callers only
                    // ever see null on failure.
                    ASLogManager.Instance.GetLogger(typeof(ASObserverPattern.ASSubject)).CriticalError("An error occurred while generating Raim Prediction", ex);
                    return null;
                }
            }
        }

        private bool RaimPredictionEnabled()
        {
            // Whether prediction is enabled is decided by the name of the user's current account.
            return MRaimPredictionManager.Instance(m_FlightController.User).IsEnabled(m_FlightController.User.CurrentAccount.Name);
        }

        /// <summary>
        /// True only when prediction is enabled for the account and the flight controller also
        /// reports RAIM calculation as enabled.
        /// </summary>
        public bool FlightReadyForRaimPrediction
        {
            get
            {
                if (!RaimPredictionEnabled())
                {
                    return false;
                }
                return m_FlightController.RaimCalculationEnabled;
            }
        }

        #region File IO
        /// <summary>
        /// This member makes sure the raim prediction is saved to disk
        /// </summary>
        /// <param name="data">the pdf data</param>
        /// <param name="fileName">the filename for the prediction</param>
        /// <returns>a string containing the file-path where the prediction was saved</returns>
        private string SavePdfFile(byte[] data, string fileName)
        {
            string folderPath = EApplication.UserInstance(m_FlightController.User).UserSettings.GetUserFriendlyOutputDir().Path;
            if (!Directory.Exists(folderPath)) Directory.CreateDirectory(folderPath);

            string filePath = Path.Combine(folderPath, fileName);
            int i = 0;
            // An existing file is deleted where possible and its name reused. If it cannot be
            // deleted, a numbered name is tried instead, e.g. "A.pdf" then "A_1.pdf" then
            // "A_2.pdf". Each suffix is built from the original fileName, so suffixes never pile
            // up.
            while (File.Exists(filePath))
            {
                if (DeleteFile(filePath)) break;
                i++;
                filePath = Path.Combine(folderPath, Path.GetFileNameWithoutExtension(fileName) + "_" + i + Path.GetExtension(fileName));
            }
            File.WriteAllBytes(filePath, data);

            // The cache is updated only after the write has succeeded.
            m_CreatedPdf = filePath;
            return filePath;
        }

        /// <summary>
        /// Any delete error is turned into false, which sends the caller's loop on to the next
        /// numbered name.
        /// </summary>
        private static bool DeleteFile(string path)
        {
            try
            {
                File.Delete(path);
                return true;
            }
            catch (System.Exception)
            {
                return false;
            }
        }
        #endregion

    }
}
