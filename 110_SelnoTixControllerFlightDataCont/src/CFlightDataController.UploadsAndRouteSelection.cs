/*
 * Handles the flight data controller's uploads of a flight and its documents, flight validity
 * checks, great-circle distances and the selected main and alternate routes. The CrewBriefing
 * uploads share one pattern: start a performance timer keyed by the flight's Gufi, call an
 * uploader, turn its result into information, warning or critical messages through
 * CInfoErrorController, and stop the timer on every path. The validity check runs a fixed chain of
 * guards over FlightSpec and the aircraft masses and ends with the calculation input validator.
 * Some warnings keep their notification Guid in a field so the previous one can be removed before
 * a new one is posted. Setting a route stores it in FlightSpec and may copy the route's flight
 * level into the matching level of the spec, which the main route repeats whenever it raises
 * FlightLevelChanged.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.ServiceModel;
using System.IO;

using SelnoTix.Controller.FlightDataController.AmexsyUpload;
using SelnoTix.Controller.DataController;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.ASUnits.Length;

using SelnoTix.Utility.ASUnits.ASMass;

using CErrorController;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Configuration;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// Flight data Controller in charge of flight spec, route and aircraft
    /// </summary>
    public partial class CFlightDataController : SelnoTix.Controller.DataController.CThreadedDataController, IObserver, INotifyPropertyTransactionEnabledObject, ITransactionEnabledObject, System.ComponentModel.INotifyPropertyChanged, IFlightDataController
    {
        #region " CB Upload "

        /// <summary>
        /// Reports the outcome of a CrewBriefing flight upload. On overall success a general
        /// information message is sent first. Then each handler result flagged
        /// ShouldNotifyOnSuccess with a non-empty ResultMessage adds its own message: information
        /// if that handler succeeded, otherwise its ErrorDescription as a warning plus a log entry.
        /// Handlers that are not flagged, or have an empty message, stay silent on overall success.
        /// </summary>
        private void NotifyUploadFlightToCrewBriefingResult(CBUploadFlightlogResult commitResult)
        {
            string message = "";
            if (commitResult.Result == CBUploadResult.Success)
            {
                message = "The flight has successfully been uploaded to CrewBriefing.";
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.information, message, FlightSpec?.UniqueId);
                foreach (var item in commitResult.UploadHandlerResults)
                {
                    if (item.ShouldNotifyOnSuccess && !string.IsNullOrEmpty(item.ResultMessage))
                    {
                        if (item.Result == CBUploadResult.Success)
                        {
                            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.information, item.ResultMessage, FlightSpec?.UniqueId);
                        }
                        else
                        {
                            CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.warning, item.ErrorDescription, FlightSpec?.UniqueId);
                            m_log.Warning("An error occurred during upload to CrewBriefing." + "\r\n" + item.ErrorDescription);
                        }
                    }
                }
            }
            else
            {
                // On overall failure every failed handler is reported as a warning, whatever its
                // ShouldNotifyOnSuccess flag. The single critical message comes after the loop, so
                // it is the last message posted.
                foreach (var item in commitResult.UploadHandlerResults)
                {
                    if (item.Result != CBUploadResult.Success)
                    {
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.warning, item.ErrorDescription, FlightSpec?.UniqueId);
                        m_log.Warning("An error occurred during upload to CrewBriefing." + "\r\n" + item.ErrorDescription);
                    }
                }


                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.critical, "An error occurred during upload to CrewBriefing.", FlightSpec?.UniqueId);
                // The log entry carries the overall ErrorDescription, while the critical message
                // shown to the user stays generic.
                m_log.CriticalError(String.Format("An error occurred during upload to CrewBriefing." + "\r\n{0}", commitResult.ErrorDescription));
            }

            // Both timers are stopped in either branch. This reads FlightSpec directly rather than
            // through the null-conditional used for the messages, so FlightSpec must be non-null
            // when this runs.
            SelnoTix.Utility.WelnoRex.PerformanceReportLogger.Stop(this.FlightSpec.Gufi, SelnoTix.Utility.WelnoRex.PerformanceActionType.UploadFlightToCB_Total);
            SelnoTix.Utility.WelnoRex.PerformanceReportLogger.Stop(this.FlightSpec.Gufi, SelnoTix.Utility.WelnoRex.PerformanceActionType.UploadFlight);
        }

        /// <summary>
        /// Asks the user whether a flight that was already downloaded should be overwritten. The
        /// download time and user come from the uploader's flight status for the prepared main log.
        /// The dialog is raised through OnShowDialogBox, and the answer arrives later in the
        /// callback set below.
        /// </summary>
        private void askUserAboutOverwriteDownloadedFlight(CBPrepareUploadFlightlogResult prepResult)
        {
            var downloadedInfo = m_CBFlightLogUploader.GetFlightStatus(prepResult.MainlogData.FlightInfo);

            ShowDialogEventArgs args = new ShowDialogEventArgs();

            args.Message = String.Format("The flight has already been downloaded {0} by {1}. Do you want to overwrite it?",
                downloadedInfo.DownloadedTime,
                downloadedInfo.DownloadedByUser);
            args.AdditionalInfo = "To turn on forced overwrite, please go to advanced settings and turn off the warning for overwriting downloaded flights.";
            args.Title = "Overwrite existing flight?";
            args.Severity = SelnoTix.Utility.ASErrorHandling.SeverityLevel.message;
            args.Buttons = GeneralWarningDialogButtons.YesNo;
            // The callback does not receive prepResult; it finalises whatever m_PrepResult holds
            // when the answer arrives. That field must therefore hold this prepared upload before
            // the dialog is shown.
            args.CallBack = CBFlightlogUploadAskUserIfAlreadyDownloadedFlightShouldBeOverwrittenCallBack;

            //send to upper layer
            OnShowDialogBox(args);
        }

        public void CBFlightlogUploadAskUserIfAlreadyDownloadedFlightShouldBeOverwrittenCallBack(UserInteractionResults callBackResult)
        {
            // Only Yes continues the upload. No or any other result leaves the prepared upload
            // unfinished and reports nothing.
            if (callBackResult == UserInteractionResults.Yes)
            {
                FinalizeUploadFlightToCrewBriefing(m_PrepResult);
            }
        }
        #endregion

        #region IFlightDataController Members

        #region " CrewBriefing "

        #endregion

        #region " AMEXSY "

        /// <summary>
        /// Uploads the flight log to AMEXSY and reports the result. The upload controller is
        /// created on first use and reused afterwards. An exception anywhere inside the try becomes
        /// a generic warning plus a log entry with the exception message, so callers never see it.
        /// </summary>
        private void UploadFlightToAMEXSY()
        {
            if (m_amexsyUploadController == null)
            {
                m_amexsyUploadController = new CAmexsyUploadController(new AMEXSYUploader());
            }

            try
            {
                // The user-specified AFTN addresses are used only when the log's parent is an
                // EFlightSpecification whose collection is an AFTNAddressesCollection with at
                // least one item. A null parent, another type or an empty collection all fall back
                // to FlightLog.AFTNAddresses.
                var flightSpec = FlightLog.Parrent as Domain.ASFlight.FlightSpecification.EFlightSpecification;

                var userSpecifiedAFTNAddressesCollection = (flightSpec == null ? null : flightSpec.UserSpecifiedAFTNAdresses) as
                                                           SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.AFTNAddressesCollection;

                if (userSpecifiedAFTNAddressesCollection == null || userSpecifiedAFTNAddressesCollection.AllItems.Count == 0)
                {
                    userSpecifiedAFTNAddressesCollection = FlightLog.AFTNAddresses;
                }

                // The filing type is only used in the message text. It is looked up before the
                // upload so that both the success and the failure message can name it.
                var defaultFilingType = m_amexsyUploadController.GetAmexsyFilingType(this.User, FlightLog.Aircraft);

                AMEXSYUploadFlightResult uploadResult = m_amexsyUploadController.UploadToAmexsy(FlightLog, userSpecifiedAFTNAddressesCollection);

                // Result may be true if all results is true
                if (uploadResult.Result == CBUploadResult.Success)
                {
                    CInfoErrorController.Instance.SendMessage(
                        CInfoErrorController.ErrorLevel.information,
                        string.Format("The flight has successfully been uploaded to AMEXSY ({0}).", defaultFilingType), FlightSpec?.UniqueId);
                }
                else
                {
                    // The placeholders are not in argument order: {1} puts the filing type on the
                    // first line and {0} puts the uploader's ResultMessage on the next.
                    var message = String.Format("An error occurred during upload to AMEXSY ({1}).\r\n{0}", uploadResult.ResultMessage, defaultFilingType);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.warning, message, FlightSpec?.UniqueId);
                    m_log.Warning(message);
                }
            }
            catch (Exception ex)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.warning, "An error occurred during upload to AMEXSY.", FlightSpec?.UniqueId);
                m_log.Warning(string.Format("An error occurred during upload to AMEXSY." + "\r\n{0}", ex.Message));
            }
        }

        #endregion AMEXSY

        #endregion IFlightDataController Members

        #region " Calculate Routes "

        /// <summary>
        /// Occurs when route comparison is in progress
        /// </summary>
        public event RouteCompareInProgressHandler RouteCompareInProgress;

        /// <summary>
        /// Raises the route compare in progress event
        /// </summary>
        /// <param name="guid"></param>
        protected void RaiseRouteCompareInProgressEvent(Guid guid)
        {
            // The handler is copied to a local first, so a subscriber removed between the null
            // check and the call cannot cause a null invocation.
            var handler = RouteCompareInProgress;
            if (handler != null)
            {
                RouteCompareEventArgs RouteCompareEventArgs = new RouteCompareEventArgs(guid);
                handler(this, RouteCompareEventArgs);
            }
        }
        /// <summary>
        /// Standard operation mode for watching if calculation finishes
        /// </summary>
        public event RouteCompareCompletedHandler RouteCompareCompleted;

        /// <summary>
        /// Raises the route compare Completed event
        /// </summary>
        /// <param name="guid"></param>
        protected void RaiseRouteCompareCompletedEvent(Guid guid)
        {
            // Uses the same local-copy pattern as the in-progress event. Both events carry only
            // the Guid passed in.
            var handler = RouteCompareCompleted;
            if (handler != null)
            {
                var RouteCompareEventArgs = new RouteCompareEventArgs(guid);
                handler(this, RouteCompareEventArgs);
            }
        }

        #endregion " Calculate Routes "

        #region " Events "

        public void OnShowDialogBox(ShowDialogEventArgs args)
        {
            // With no subscriber the request is dropped, so a callback set in args, such as the
            // overwrite question's, is never invoked.
            if (OnShowDialogBoxEvent != null)
            {
                OnShowDialogBoxEvent(this, args);
            }
        }

        #endregion " Events "

        #region " SignalWin "

        protected bool createSignalWin()
        {
            // Writes the current local date and time, in the current culture's short formats, to
            // the signal file and replaces any earlier content. An I/O failure propagates as an
            // exception; otherwise the method returns true.
            File.WriteAllText(getSignalWinFileName(), String.Format("{0} {1}", DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString()));

            return true;
        }

        protected string getSignalWinFileName()
        {
            // The file sits in the configured temp communications folder under the fixed name
            // Signal.win.
            var app_path = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder.Path;
            return Path.Combine(app_path, "Signal.win");
        }

        #endregion " SignalWin "

        #region " Valid Check "

        /// <summary>
        /// Check if flight is valid for calculation. Only used internally
        /// </summary>
        public bool IsFlightValid()
        {
            // Guards run in a fixed order and the first failing one returns false. Later checks
            // and their side effects, such as the calculation input message, happen only when
            // every earlier guard passed.
            if (null == FlightSpec)
            {
                return false;
            }

            //5. Check if flight spec has:
            //a. Aircraft type
            if (string.IsNullOrWhiteSpace(FlightSpec.FLTNumber))
            {
                return false;
            }

            if (null == FlightSpec.Aircraft)
            {
                return false;
            }

            // The flight counts as invalid when SetFlightFMSNotValidWarning returns true.
            if (SetFlightFMSNotValidWarning())
            {
                return false;
            }

            if (null == DepartureAirport || null == DestinationAirport)
            {
                return false;
            }

            // An unset departure time equals DateTime's default value; any other time passes this
            // check.
            if (DepartureTime == default(DateTime))
            {
                return false;
            }

            // A zero or negative flight level rejects the flight.
            if (Flightlevel <= 0)
            {
                return false;
            }

            // This call also refreshes m_AreAircraftMassesWithinLimits as a side effect.
            if (!AreAircraftMassesWithinLimits())
            {
                return false;
            }

            // A reclearance flight needs a selected in-flight decision point; other flights skip
            // this check.
            if (FlightSpec.IsReclearenceFlight && FlightSpec.ReclearanceInFlightSelectedDecisionPoint == null)
            {
                return false;
            }

            if (!FlightSpec.IsLocalFlightValid)
            {
                return false;
            }

            // The validator receives the spec, the selected route, the default
            // EFlightCalculationType and the landing mass.
            var validationResult = new SelnoTix.Domain.ASFlight.PPSEXECalculation.PPSExeCalculationInputDataValidator().ValidatePPSExeCalculationInput(FlightSpec, SelectedRoute, default(SelnoTix.Domain.ASFlight.FlightCalculation.EFlightCalculationType), AircraftLandingMass);

            // The message is updated before IsValid is checked, so this runs for valid and invalid
            // results alike.
            SetCalculationInputNotValidMessage(validationResult);
            if (!validationResult.IsValid)
            {
                return false;
            }

            return true;
        }

        #region Flight Valid Check Sub Methods

        /// <summary>
        /// Keeps at most one item 18 warning stored. Any earlier warning is removed first. A new
        /// critical notification is posted, and its Guid kept, only when REG/ is missing.
        /// </summary>
        private void SetFlightATC18NotValidWarning()
        {
            ResetFlightATC18NotValidWarning();
            if (!IsFlightATCItem18NMValid())
            {
                m_LastWarningMessageFlightATCItem18NotValidGuid = CInfoErrorController.Instance.SendMessage(
                    CInfoErrorController.ErrorLevel.critical,
                    "REG/ in item 18 of FPL is missing. Upload to AMEXSY not possible",
                    FlightSpec != null ? FlightSpec.UniqueId : default(Guid?));
            }
        }

        private void ResetFlightATC18NotValidWarning()
        {
            // Guid.Empty marks that no warning is outstanding. The field is cleared after removal,
            // so a second reset does nothing.
            if (m_LastWarningMessageFlightATCItem18NotValidGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageFlightATCItem18NotValidGuid);
                m_LastWarningMessageFlightATCItem18NotValidGuid = Guid.Empty;
            }
        }

        /// <summary>
        /// Returns true when the text of ATCItem18 contains REG/ in any letter case, because the
        /// text is upper-cased first. For example, an item 18 reading reg/abc passes, while one
        /// with no REG/ entry fails and writes a critical log entry. FlightSpec and ATCItem18 must
        /// be non-null, since ToString is called on it.
        /// </summary>
        public bool IsFlightATCItem18NMValid()
        {
            var FAILOPERATION = false;
            if (!string.IsNullOrEmpty(FlightSpec.ATCItem18.ToString()) &&
                FlightSpec.ATCItem18.ToString().ToUpper().Contains("REG/"))
            {
                FAILOPERATION = true;
            }

            if (!FAILOPERATION)
            {
                m_log.CriticalError("REG/ in item 18 of FPL is missing. Upload to AMEXSY not possible");
            }

            return FAILOPERATION;
        }

        /// <summary>
        /// Compares six masses with their limits in turn: traffic load, zero fuel, actual fuel,
        /// ramp, take-off and landing. The cached flag is set to false first, so an early return on
        /// any exceeded limit leaves it false. It becomes true only after all six checks pass. The
        /// 1d is handed to BiggerThan unchanged with every comparison.
        /// </summary>
        public bool AreAircraftMassesWithinLimits()
        {
            m_AreAircraftMassesWithinLimits = false;

            // wenn Masse grˆeßer als Limit die Validierung abbrechen
            if (AircraftTrafficLoad.BiggerThan(AircraftTrafficLoadLimit, 1d))
            {
                return false;
            }

            // wenn Masse grˆeßer als Limit die Validierung abbrechen
            if (AircraftZeroFuelMass.BiggerThan(AircraftZeroFuelMassLimit, 1d))
            {
                return false;
            }

            // wenn Masse grˆeßer als Limit die Validierung abbrechen
            if (AircraftActualFuel.BiggerThan(AircraftActualFuelLimit, 1d))
            {
                return false;
            }

            // wenn Masse grˆeßer als Limit die Validierung abbrechen
            if (AircraftRampMass.BiggerThan(AircraftRampMassLimit, 1d))
            {
                return false;
            }

            // wenn Masse grˆeßer als Limit die Validierung abbrechen
            if (AircraftTakeOffMass.BiggerThan(TakeOffMassLimit, 1d))
            {
                return false;
            }

            // wenn Masse grˆeßer als Limit die Validierung abbrechen
            if (AircraftLandingMass.BiggerThan(LandingMassLimit, 1d))
            {
                return false;
            }

            m_AreAircraftMassesWithinLimits = true;
            return true;
        }

        /// <summary>
        /// Set user specified airport warning
        /// </summary>
        /// <param name="airport"></param>
        /// <returns>Returns true if warning is set</returns>
        private bool SetUserAirportNotValidWarning(EAirport airport)
        {
            // Returns true when a warning was posted. Any earlier warning is removed first, so a
            // valid airport clears a stale warning and an invalid one replaces it. A null airport
            // counts as valid and only clears.
            var airportNotValid = false;
            ResetUserAirportNotValidWarning();

            if (!IsUserAirportValid(airport))
            {
                airportNotValid = true;
                // User specified AD or ALT not valid.
                m_LastWarningMessageUserAirportNotValidGuid = CInfoErrorController.Instance.SendMessage(
                    CInfoErrorController.ErrorLevel.warning,
                    string.Format(m_UserAirportNotValidMessage, airport.ICAO),
                    FlightSpec?.UniqueId);
            }

            return airportNotValid;
        }

        /// <summary>
        /// Reset user specified airport warning
        /// </summary>
        private void ResetUserAirportNotValidWarning()
        {
            // Removes the stored notification and resets the Guid field, so the next
            // SetUserAirportNotValidWarning starts with no outstanding warning.
            if (m_LastWarningMessageUserAirportNotValidGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageUserAirportNotValidGuid);
                m_LastWarningMessageUserAirportNotValidGuid = Guid.Empty;
            }
        }

        /// <summary>
        /// Check if the airport specified by user (D/ALT airports) are valid for the user.
        /// </summary>
        /// <param name="airport"></param>
        public bool IsUserAirportValid(SelnoTix.NavigationDatabase.Interfaces.IAirport airport)
        {
            // Null airports and airports that are not EUserAirport count as valid, so only
            // user-defined airports are checked. For those the only rule is a non-null FIR. A
            // failure is logged with Identifier, while the user warning built by
            // SetUserAirportNotValidWarning uses ICAO.
            var valid = true;

            if (airport == null)
            {
                return valid;
            }

            if (!(airport is SelnoTix.Domain.Airport.EUserAirport))
            {
                return valid;
            }

            if (airport.FIR == null)
            {
                valid = false;
                m_log.CriticalError(string.Format(m_UserAirportNotValidMessage, airport.Identifier));
            }

            return valid;
        }

        #endregion

        #endregion " Valid Check "

        /// <summary>
        /// Load Sheet Path of the current flight
        /// </summary>
        public string LoadSheetFilePath
        {
            get
            {
                return _loadSheetFilePath;
            }
            set
            {
                _loadSheetFilePath = value;
            }
        }

        /// <summary>
        /// True is Load Sheet File is created (evaluation is done when the property is called
        /// </summary>
        public bool LoadSheetCreated
        {
            // Checked against the file system on every read, so the result follows files created
            // or deleted after LoadSheetFilePath was set. A null or empty path gives false without
            // touching the disk.
            get
            {
                //if the file exists return true
                if (!string.IsNullOrEmpty(LoadSheetFilePath) && new FileInfo(LoadSheetFilePath).Exists)
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Open the load sheet
        /// </summary>
        public void OpenLoadSheet()
        {
            // Does nothing when no load sheet file exists. Any exception from starting the process
            // is logged and reported to the user as a warning instead of being rethrown.
            try
            {
                if (LoadSheetCreated)
                {
                    Process.Start(LoadSheetFilePath);
                }
            }
            catch (Exception ex)
            {
                global::SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(CFlightDataController)).CriticalError("OpenLoadSheet", ex);
                // LOADSHEET: CrewBriefing info errors -> Unable to open LoadSheet file
                CInfoErrorController.Instance.SendMessage(
                    CInfoErrorController.ErrorLevel.warning,
                    "Unable to open Load Sheet file",
                    FlightSpec?.UniqueId);
            }
        }

        /// <summary>
        /// Upload Load Sheet to Crew Briefing
        /// </summary>
        public void UploadLoadSheetToCrewBriefing()
        {
            // The timer starts before the try so the finally block stops it on every path. That
            // includes the early return when no load sheet exists, which sends no message at all.
            // Otherwise the mediator's boolean result picks the success or failure message, and an
            // exception is reported with the same failure text.
            SelnoTix.Utility.WelnoRex.PerformanceReportLogger.Start(FlightSpec.Gufi, SelnoTix.Utility.WelnoRex.PerformanceActionType.CrewBriefingUploadLoadSheet, "Upload of Load Sheet via webservice to CrewBriefing", "");
            var uploadFileString = "Load Sheet";
            try
            {
                if (!LoadSheetCreated)
                {
                    return;
                }

                // LOADSHEET: CrewBriefing info errors -> Upload to CrewBriefing of attachments
                if (global::SelnoTix.ASDocumentUpload.Mediator.MPPSDocumentUploadManager.UploadLoadSheetDocument(FlightSpec, LoadSheetFilePath))
                {
                    CInfoErrorController.Instance.SendMessage(
                        CInfoErrorController.ErrorLevel.information,
                        "Upload of " + uploadFileString + " to CrewBriefing succeeded",
                        FlightSpec?.UniqueId);
                }
                else
                {
                    // LOADSHEET: CrewBriefing info errors -> Upload to CrewBriefing of attachments
                    CInfoErrorController.Instance.SendMessage(
                        CInfoErrorController.ErrorLevel.warning,
                        "Upload of " + uploadFileString + " to CrewBriefing failed",
                        FlightSpec?.UniqueId);
                }
            }
            catch (Exception ex)
            {
                global::SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(CFlightDataController)).CriticalError("UploadLoadSheetToCrewBriefing", ex);
                // LOADSHEET: CrewBriefing info errors -> Upload to CrewBriefing of attachments
                CInfoErrorController.Instance.SendMessage(
                    CInfoErrorController.ErrorLevel.warning,
                    "Upload of " + uploadFileString + " to CrewBriefing failed",
                    FlightSpec?.UniqueId);
            }
            finally
            {
                SelnoTix.Utility.WelnoRex.PerformanceReportLogger.Stop(FlightSpec.Gufi, SelnoTix.Utility.WelnoRex.PerformanceActionType.CrewBriefingUploadLoadSheet);
            }
        }

        /// <summary>
        /// Upload Raim Prediction to Crew Briefing
        /// </summary>
        public void UploadRaimPredictionToCrewBriefing(string path)
        {
            // Follows the same timer and reporting pattern as the load sheet upload, with a
            // different guard. The flight must already exist on CrewBriefing according to
            // WasUploadedToCrewbriefing; otherwise a warning is sent and nothing is uploaded. The
            // path goes to UploadDocumentToFlight without a check of its own here.
            SelnoTix.Utility.WelnoRex.PerformanceReportLogger.Start(FlightSpec.Gufi, SelnoTix.Utility.WelnoRex.PerformanceActionType.CrewBriefingUploadRaimPrediction, "Upload of Raim Prediction via webservice to CrewBriefing", "");
            var uploadFileString = "Raim Prediction";
            try
            {
                if (!FlightSpec.WasUploadedToCrewbriefing)
                {
                    CInfoErrorController.Instance.SendMessage(
                    CInfoErrorController.ErrorLevel.warning,
                     "Current flight does not exist on CrewBriefing",
                     FlightSpec?.UniqueId);
                    return;
                }

                // LOADSHEET: CrewBriefing info errors -> Upload to CrewBriefing of attachments
                if (global::SelnoTix.ASDocumentUpload.Mediator.MPPSDocumentUploadManager.UploadDocumentToFlight(
                    FlightSpec, path))
                {
                    CInfoErrorController.Instance.SendMessage(
                        CInfoErrorController.ErrorLevel.information,
                        "Upload of " + uploadFileString + " to CrewBriefing succeeded",
                        FlightSpec?.UniqueId);
                }
                else
                {
                    // LOADSHEET: CrewBriefing info errors -> Upload to CrewBriefing of attachments
                    CInfoErrorController.Instance.SendMessage(
                        CInfoErrorController.ErrorLevel.warning,
                        "Upload of " + uploadFileString + " to CrewBriefing failed",
                        FlightSpec?.UniqueId);
                }
            }
            catch (Exception ex)
            {
                global::SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(CFlightDataController)).CriticalError("UploadRaimPredictionToCrewBriefing", ex);
                // LOADSHEET: CrewBriefing info errors -> Upload to CrewBriefing of attachments
                CInfoErrorController.Instance.SendMessage(
                    CInfoErrorController.ErrorLevel.warning,
                    "Upload of " + uploadFileString + " to CrewBriefing failed",
                    FlightSpec?.UniqueId);
            }
            finally
            {
                SelnoTix.Utility.WelnoRex.PerformanceReportLogger.Stop(FlightSpec.Gufi, SelnoTix.Utility.WelnoRex.PerformanceActionType.CrewBriefingUploadRaimPrediction);
            }
        }

        /// <summary>
        /// Upload Single Engine Ops report to Crew Briefing
        /// </summary>
        public void UploadSingleEngineReportToCrewBriefing(string path)
        {
            // Follows the RAIM upload pattern but calls UploadSingleEngineOpsDocument. Its
            // exception logger is obtained for GetType(), the runtime type, rather than
            // typeof(CFlightDataController), so a derived controller logs under its own type.
            SelnoTix.Utility.WelnoRex.PerformanceReportLogger.Start(FlightSpec.Gufi, SelnoTix.Utility.WelnoRex.PerformanceActionType.CrewBriefingUploadSingleEngineOps, "Upload of Single Engine Ops report via webservice to CrewBriefing", "");
            try
            {
                if (!FlightSpec.WasUploadedToCrewbriefing)
                {
                    CInfoErrorController.Instance.SendMessage(
                    CInfoErrorController.ErrorLevel.warning,
                     "Current flight does not exist on CrewBriefing",
                     FlightSpec?.UniqueId);
                    return;
                }

                // LOADSHEET: CrewBriefing info errors -> Upload to CrewBriefing of attachments
                if (global::SelnoTix.ASDocumentUpload.Mediator.MPPSDocumentUploadManager.UploadSingleEngineOpsDocument(
                    FlightSpec, path))
                {
                    CInfoErrorController.Instance.SendMessage(
                        CInfoErrorController.ErrorLevel.information,
                        "Upload of Single Engine Ops report to CrewBriefing succeeded",
                        FlightSpec?.UniqueId);
                }
                else
                {
                    // LOADSHEET: CrewBriefing info errors -> Upload to CrewBriefing of attachments
                    CInfoErrorController.Instance.SendMessage(
                        CInfoErrorController.ErrorLevel.warning,
                        "Upload of Single Engine Ops report to CrewBriefing failed",
                        FlightSpec?.UniqueId);
                }
            }
            catch (Exception ex)
            {
                SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(GetType()).CriticalError("UploadSingleEngineReportToCrewBriefing Failed", ex);

                CInfoErrorController.Instance.SendMessage(
                        CInfoErrorController.ErrorLevel.warning,
                        "Upload of Single Engine Ops report to CrewBriefing failed",
                        FlightSpec?.UniqueId);
            }
            finally
            {
                SelnoTix.Utility.WelnoRex.PerformanceReportLogger.Stop(FlightSpec.Gufi, SelnoTix.Utility.WelnoRex.PerformanceActionType.CrewBriefingUploadSingleEngineOps);
            }
        }

        /// <summary>
        /// Returns the calculator held by m_FlightCalculator.Instance. Because this is virtual, a
        /// derived controller can supply another calculator, and CloseFlightCalculator closes
        /// whichever one this returns.
        /// </summary>
        protected virtual SelnoTix.Domain.ASFlight.FlightCalculation.IFlightCalculator FlightCalculator
        {
            get
            {
                return m_FlightCalculator.Instance;
            }
        }

        public virtual void CloseFlightCalculator()
        {
            FlightCalculator.Close();
        }

        #region " Greatcircle Distance "

        /// <summary>
        /// Calculates the distance between the departure and the destination airport.
        /// Takes payed distance from the nav db
        /// </summary>
        /// <returns></returns>
        protected virtual ASLength calculateGreatcircleDistance(EAirport sourceAirport, EAirport targetAirport)
        {
            // A null airport raises ArgumentNullException, and an airport without a Position
            // raises ArgumentException, so callers that may lack airports must check first, as the
            // distance properties below do. The result is Calculate2DDistance between the two
            // positions, wrapped as an ASLength in nautical miles.
            if (sourceAirport == null || targetAirport == null)
            {
                throw new System.ArgumentNullException();
            }

            if (sourceAirport == null || sourceAirport.Position == null)
            {
                throw new System.ArgumentException("Source airport has no reference position");
            }
            if (targetAirport == null || targetAirport.Position == null)
            {
                throw new System.ArgumentException("Target airport has no reference position");
            }

            ASPoint departurePoint = new ASPoint(sourceAirport.Position);
            ASPoint destinationPoint = new ASPoint(targetAirport.Position);

            return ASLength.Create<NauticalMile>(departurePoint.Calculate2DDistance(destinationPoint));
        }

        /// <summary>
        /// Measures departure to destination. Returns null instead of throwing when either airport
        /// is missing, but an airport without a position still throws from
        /// calculateGreatcircleDistance.
        /// </summary>
        public ASLength GreatcircleDistance
        {
            get
            {
                if (DepartureAirport == null || DestinationAirport == null)
                {
                    return null;
                }
                return calculateGreatcircleDistance(this.DepartureAirport, this.DestinationAirport);
            }
        }

        /// <summary>
        /// Alternate distances start at the destination: to ALT1 here and to ALT2 below.
        /// </summary>
        public ASLength ALT1GreatcircleDistance
        {
            get
            {
                if (DestinationAirport == null || ALT1 == null)
                {
                    return null;
                }
                return calculateGreatcircleDistance(this.DestinationAirport, this.ALT1);
            }
        }

        public ASLength ALT2GreatcircleDistance
        {
            get
            {
                if (DestinationAirport == null || ALT2 == null)
                {
                    return null;
                }
                return calculateGreatcircleDistance(this.DestinationAirport, this.ALT2);
            }
        }

        /// <summary>
        /// The take-off alternate is measured from the departure airport instead of the
        /// destination.
        /// </summary>
        public ASLength DALTGreatcircleDistance
        {
            get
            {
                if (DepartureAirport == null || DALT == null)
                {
                    return null;
                }
                return calculateGreatcircleDistance(this.DepartureAirport, this.DALT);
            }
        }

        #endregion " Greatcircle Distance "

        #region " Flight Route "

        /// <summary>
        /// Null when routeManager is not an MRouteManager, because of the as cast.
        /// </summary>
        protected SelnoTix.Domain.ASRoute.MRouteManager RouteManager
        {
            get
            {
                return routeManager as MRouteManager;
            }
        }

        /// <summary>
        /// Currently Selected Route
        /// </summary>
        public EFlightRoute SelectedRoute
        {
            // Reads and writes go straight to FlightSpec.FlightRoute. Without a FlightSpec the
            // getter returns null and the setter ignores the value.
            get
            {
                if (FlightSpec == null)
                {
                    return null;
                }

                return FlightSpec.FlightRoute;
            }
            set
            {
                if (FlightSpec == null)
                {
                    return;
                }

                // The handler is detached from the old route before it is replaced, so a route
                // that is no longer selected stops driving the flight level. Setting the same
                // route again leaves exactly one subscription.
                if (FlightSpec.FlightRoute != null)
                {
                    FlightSpec.FlightRoute.FlightLevelChanged -= FlightRoute_FlightLevelChanged;
                }

                FlightSpec.FlightRoute = value;

                if (FlightSpec.FlightRoute != null)
                {
                    // Only a non-null route resets the ERA override flag, clears temporary map
                    // items and subscribes to level changes; setting null skips all three.
                    HasUserOverridenDefaultERASetting = false;
                    //remove temporary route to show the current route
                    ClearTemporaryMapItems();

                    FlightSpec.FlightRoute.FlightLevelChanged += FlightRoute_FlightLevelChanged;
                }

                // Every assignment, including null, replaces the user AFTN addresses with an empty
                // collection, which UploadFlightToAMEXSY treats the same as having none.
                FlightSpec.UserSpecifiedAFTNAdresses = new SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses.AFTNAddressesCollection();

                // Flight Level in Flightspec defines the altitude for every planning view except the vertical
                // Flight Level in FlightRoute is used for profile view.
                UpdateFlightlevelFromFlightRoute(FlightSpec.FlightRoute);
            }
        }

        /// <summary>
        /// Re-applies the route's flight level only when the selected route's ATC route text
        /// contains F999, the same text that lets the route level through while level optimisation
        /// is enabled. SelectedRoute and its ATCRoute must be non-null here.
        /// </summary>
        private void ATCRouteChanged(object sender, EventArgs e)
        {
            if (SelectedRoute.ATCRoute.Contains("F999"))
                UpdateFlightlevelFromFlightRoute(FlightSpec.FlightRoute);
        }

        /// <summary>
        /// FlightRoute.FlightLevel was changed due to some optimzation process or vertical wp drag & drop
        /// 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FlightRoute_FlightLevelChanged(object sender, EventArgs e)
        {
            // Keeps the spec's flight level following the main route when that route reports a
            // level change; the same rules as a route assignment apply.
            UpdateFlightlevelFromFlightRoute(FlightSpec.FlightRoute);
        }

        /// <summary>
        /// Update flight level from given route.
        /// </summary>
        /// <param name="newRoute"></param>
        private void UpdateFlightlevelFromFlightRoute(EFlightRoute newRoute)
        {
            // A missing spec or route, or a route level of 0, leaves the spec unchanged. With
            // level optimisation enabled, the route's level is taken only when its ATC route
            // contains F999. ShouldFlightlevelChangeDueToRouteChange must then allow the change.
            // For example, a route at level 350 with optimisation off and that flag true leads to
            // SetFlightLevel(350) with source FlightRouteFL.
            if (FlightSpec == null)
            {
                return;
            }

            if (newRoute == null)
            {
                return;
            }

            if (newRoute.FlightLevel == 0)
            {
                return;
            }

            if (FlightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization && !newRoute.ATCRoute.Contains("F999"))
                return;

            if (FlightSpec.ShouldFlightlevelChangeDueToRouteChange)
            {
                FlightSpec.SetFlightLevel(newRoute.FlightLevel, EFlightLevelSource.FlightRouteFL);
            }
        }

        /// <summary>
        /// Currently Selected Route to Alternat1
        /// </summary>
        public EFlightRoute SelectedRouteToAlternate1
        {
            // Returns FlightSpec.ALT1Route, or null when there is no FlightSpec.
            get
            {
                if (FlightSpec != null)
                {
                    EFlightRoute eFlightRoute = FlightSpec.ALT1Route;
                    if (eFlightRoute != null)
                        return eFlightRoute;
                }

                return null;
            }
            set
            {
                // This setter has no FlightSpec guard, so FlightSpec must be set before assigning.
                // After the route is stored, the ALT1 level is updated, and
                // RaiseAlternateRouteChanged runs for every assignment, including null.
                FlightSpec.ALT1Route = value;

                if (value == null)
                {
                    m_log.Debug("FP-2170 - Alt1 route is set to null");
                }
                UpdateFlightlevelAlt1FromFlightRoute(FlightSpec.ALT1Route);

                RaiseAlternateRouteChanged();
            }
        }

        /// <summary>
        /// Update flightlevel for Alt-1 from route. 
        /// If not the same and setting not disabled, update the flightlevel!
        /// </summary>
        /// <param name="newRoute"></param>
        private void UpdateFlightlevelAlt1FromFlightRoute(EFlightRoute newRoute)
        {
            // The route level is not copied directly. It goes through GetLegalFlightLevel with the
            // aircraft, destination and ALT1, and the result is stored with source OptimumFL. The
            // user is told only when a non-zero previous level changed. For example, old 0 and new
            // 240 sends nothing, while old 240 and new 260 reports a change from 240 to 260.
            if (FlightSpec == null || newRoute == null || newRoute.FlightLevel == 0 || !FlightSpec.ShouldFlightlevelAlt1ChangeDueToRouteChange)
            {
                return;
            }
            m_log.Debug("FP-2170 - Updating FlightlevelAlt1 from FlightRoute");
            var oldFlightLevel = FlightSpec.FlightlevelAlt1;
            var flightlevel = Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.GetLegalFlightLevel(newRoute.FlightLevel, Aircraft, DestinationAirport, ALT1, true);
            FlightSpec.SetFlightLevelAlt1(flightlevel, EFlightLevelSource.OptimumFL);

            if (oldFlightLevel != 0 && oldFlightLevel != FlightSpec.FlightlevelAlt1)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.information,
                                                           string.Format(
                                                               "Flightlevel to Alternate has been changed from {0} to {1}",
                                                               oldFlightLevel, FlightSpec?.FlightlevelAlt1), FlightSpec?.UniqueId);
            }

        }

        /// <summary>
        /// Currently Selected Route to Alternat2
        /// </summary>
        public EFlightRoute SelectedRouteToAlternate2
        {
            get
            {
                if (FlightSpec != null)
                {
                    EFlightRoute eFlightRoute = FlightSpec.ALT2Route;
                    if (eFlightRoute != null)
                        return eFlightRoute;
                }

                return null;
            }
            set
            {
                // Works like the ALT1 setter: FlightSpec must be non-null, the ALT2 level follows
                // the route, and the alternate route change is raised for every assignment.
                FlightSpec.ALT2Route = value;

                UpdateFlightlevelAlt2FromFlightRoute(FlightSpec.ALT2Route);

                RaiseAlternateRouteChanged();
            }
        }

        /// <summary>
        /// Update flightlevel for Alt-2 from route. 
        /// If not the same and setting not disabled, update the flightlevel!
        /// </summary>
        /// <param name="newRoute"></param>
        private void UpdateFlightlevelAlt2FromFlightRoute(EFlightRoute newRoute)
        {
            // Mirrors the ALT1 update, with ALT2 as the target airport and its own flag and
            // message text.
            if (FlightSpec == null || newRoute == null || newRoute.FlightLevel == 0 || !FlightSpec.ShouldFlightlevelAlt2ChangeDueToRouteChange)
            {
                return;
            }
            var oldFlightLevel = FlightSpec.FlightlevelAlt2;
            var flightlevel = Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.GetLegalFlightLevel(newRoute.FlightLevel, Aircraft, DestinationAirport, ALT2, true);
            FlightSpec.SetFlightLevelAlt2(flightlevel, EFlightLevelSource.OptimumFL);
            if (oldFlightLevel != 0 && oldFlightLevel != FlightSpec.FlightlevelAlt2)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.information,
                                                           string.Format(
                                                               "Flightlevel to 2nd Alternate has been changed from {0} to {1}",
                                                               oldFlightLevel, FlightSpec?.FlightlevelAlt2), FlightSpec?.UniqueId);
            }
        }

        /// <summary>
        /// Currently Selected Route to DAltanat
        /// </summary>
        public EFlightRoute SelectedRouteToDAlternate
        {
            get
            {
                if (FlightSpec != null)
                {
                    EFlightRoute eFlightRoute = FlightSpec.DALTRoute;
                    if (eFlightRoute != null)
                        return eFlightRoute;
                }

                return null;
            }
            set
            {
                // Like the other alternate setters, this requires a FlightSpec and raises the
                // alternate route change for every value, including null.
                FlightSpec.DALTRoute = value;

                UpdateFlightlevelDAltFromFlightRoute(FlightSpec.DALTRoute);

                RaiseAlternateRouteChanged();
            }
        }

        /// <summary>
        /// Update flightlevel for DAlt from route. 
        /// If not the same and setting not disabled, update the flightlevel!
        /// </summary>
        /// <param name="newRoute"></param>
        private void UpdateFlightlevelDAltFromFlightRoute(EFlightRoute newRoute)
        {
            // Unlike the ALT1 and ALT2 updates, the take-off alternate takes the route level
            // unchanged, without GetLegalFlightLevel, and records FlightRouteFL as its source. The
            // message rule is the same: a message is sent only when a non-zero previous level
            // changed.
            if (FlightSpec == null || newRoute == null || newRoute.FlightLevel == 0 || !FlightSpec.ShouldFlightlevelDAltChangeDueToRouteChange)
            {
                return;
            }

            var oldFlightLevel = FlightSpec.FlightlevelDAlt;
            FlightSpec.SetFlightLevelDAlt(newRoute.FlightLevel, EFlightLevelSource.FlightRouteFL);
            if (oldFlightLevel != 0 && oldFlightLevel != FlightSpec.FlightlevelDAlt)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.information,
                                                           string.Format(
                                                               "Flightlevel to T/O Alternate has been changed from {0} to {1}",
                                                               oldFlightLevel, FlightSpec?.FlightlevelDAlt), FlightSpec?.UniqueId);
            }
        }
        #endregion " Flight Route "
    }
}
