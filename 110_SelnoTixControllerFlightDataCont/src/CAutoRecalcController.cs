/*
 * Works through a list of recalculation jobs, one at a time. For each job it reads the stored FLT
 * text into a flight specification, validates it, fills in any missing alternate routes,
 * calculates the flight log, rejects overloaded results and uploads the rest. Results go out
 * through two events: a free-text progress event and a per-job status event carrying the job id
 * and stopwatch. `CalculateAndUploadFlights` creates the data-completion engine that
 * `PrepareToUploadFlight` later uses, so the other private steps only work when called from that
 * loop. Before each flight, a stop file is checked; if it exists, the whole run ends with an
 * `ApplicationException`.
 */
using SignatureSettings = SelnoTix.Business.Configuration.Model.SignatureSettings;
using ASInterfaces.UserInterfaces;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.FlightDataController.FMSProvider;
using SelnoTix.Controller.FlightDataController.NextLegFlightList;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASMediator.Exceptions;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASUploadScheduleFlight.AdditionalCalculations;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASUnits.ASMass;
using ConfigurationUtilities;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// Drives the calculate-and-upload run for a single user, with the settings, stop-file path and
    /// job list given at construction. An instance is built for a single run and disposed
    /// afterwards to release its background worker.
    /// </summary>
    public class CAutoRecalcController : IDisposable
    {
        /// <summary>
        /// Raised on the calling thread with a flight tag and a free-text message; "???" stands in
        /// for the tag until a specification has been built.
        /// </summary>
        public event AutoRecalcProgressEventHandler ProgressUpdated;
        /// <summary>
        /// Raised once per job with a complete or fail status, the job's id and its stopwatch, so a
        /// listener can record the outcome.
        /// </summary>
        public event AutoRecalcUpdateJobStatusEventHandler ProgressUpdateJobStatus;
        private IUserSettings m_UserSettings;
        private IUser m_User;
        private string m_AppVersion;
        private MRouteManager m_RouteManager;
        private FlightDataCompletionEngine m_FlightDataCompleterEngine;
        private BackgroundWorker m_additionalCalculationsWorker;
        /// <summary>
        /// Jobs for the background worker; `AdditionalCalculationsWorker_DoWork` dequeues from it
        /// until it is empty.
        /// </summary>
        private ConcurrentQueue<IAdditionalCalculation> m_additionalJobs;
        /// <summary>
        /// Path of the stop-request file; a null or empty path disables the stop check.
        /// </summary>
        private string m_StopController;
        private List<IERecalcFlightSpecification> m_ListOfFlights;
        private ASLog m_log = ASLogManager.Instance.GetLogger(typeof(CAutoRecalcController));
        /// <summary>
        /// Reason returned by `ShouldUploadAfterCalculation` when the calculated log is not an
        /// `EFlightLog`.
        /// </summary>
        private const string NOVALIDFLIGHTLOG = "No valid flightlog";
        /// <summary>
        /// Placeholders: {0} the overload amount as a positive whole number, {1} the weight unit
        /// abbreviation, {2} the UT value read from the main log.
        /// </summary>
        private const string FLIGHTOVERLOADED = "No valid flight - overloaded with {0} {1} <{2}>";
        private const string NOTUPLOADTOCB = "Not uploading to Crew Briefing";

        /// <summary>
        /// Wires the worker's handlers but does not start it. The route manager is fetched with an
        /// `as` cast, so it is null when the user instance holds a different type;
        /// `FindRouteForFlight` then skips route finding.
        /// </summary>
        public CAutoRecalcController(IUser user, string appVersion, IUserSettings userSettings, string stopJobName, List<IERecalcFlightSpecification> listOfRecalcFlight)
        {
            this.m_User = user;
            this.m_AppVersion = appVersion;
            this.m_StopController = stopJobName;
            this.m_UserSettings = userSettings;
            this.m_ListOfFlights = listOfRecalcFlight;
            this.m_additionalCalculationsWorker = new BackgroundWorker();
            this.m_additionalCalculationsWorker.DoWork += new DoWorkEventHandler(this.AdditionalCalculationsWorker_DoWork);
            this.m_additionalCalculationsWorker.ProgressChanged += new ProgressChangedEventHandler(this.AdditionalCalculationsWorker_ProgressChanged);
            this.m_additionalCalculationsWorker.WorkerReportsProgress = true;
            this.m_additionalJobs = new ConcurrentQueue<IAdditionalCalculation>();
            this.m_RouteManager = ASConfiguration.EApplication.UserInstance(this.m_User).RouteManager as MRouteManager;
            this.m_log.DebugFormat("CAutoRecalcController: {0}", this.m_User.UserName);
        }

        public MRouteManager RouteManager
        {
            get
            {
                return this.m_RouteManager;
            }
        }

        public IUserSettings UserSettings
        {
            get
            {
                return this.m_UserSettings;
            }
        }

        /// <summary>
        /// Treats the existence of the stop file as a one-shot request: the file is deleted so the
        /// next run does not stop too, and the `ApplicationException` is thrown from the finally
        /// block. If checking or deleting the file throws, the error is logged, the flag stays
        /// false and processing continues.
        /// </summary>
        private void StoppingOfAutoRecalcControllerRequested()
        {
            bool flag = false;
            try
            {
                if (!string.IsNullOrEmpty(this.m_StopController) && System.IO.File.Exists(this.m_StopController))
                {
                    System.IO.File.Delete(this.m_StopController);
                    this.m_log.Info("Stopping of service requested.....");
                    flag = true;
                }
            }
            catch (Exception ex)
            {
                this.m_log.FatalError("Error occurred while stopping:", ex);
            }
            finally
            {
                if (flag)
                    throw new ApplicationException("Stopping of service requested.....");
            }
        }

        /// <summary>
        /// Each job's failure is caught and reported, and the loop moves on. A stop request is not
        /// caught, so it ends the run and leaves later jobs untouched. For example, with three jobs
        /// and a stop file created during the second, the third job is never prepared.
        /// </summary>
        public void CalculateAndUploadFlights()
        {
            // The total is taken once and used only for the "Flight n of N" progress text.
            int num1 = this.m_ListOfFlights.Count<IERecalcFlightSpecification>();
            int numberOfFlight = 0;
            // Must exist before `PrepareToUploadFlight` runs, which uses this engine for the fuel
            // data.
            this.m_FlightDataCompleterEngine = new FlightDataCompletionEngine(this.m_User);
            foreach (IERecalcFlightSpecification listOfFlight in this.m_ListOfFlights)
            {
                // Deliberately outside the try, so the stop exception escapes the per-flight
                // handlers below.
                this.StoppingOfAutoRecalcControllerRequested();
                string str = "???";
                EFlightSpecification flightSpec = null;
                try
                {
                    // Counted before preparation so the first job reads "Flight 1 of N", even if
                    // it fails.
                    ++numberOfFlight;
                    flightSpec = this.PrepareToRecalculateFlight(listOfFlight, numberOfFlight, num1);
                    // The tag stays "???" when preparation throws, so status messages for such
                    // jobs show no flight identity.
                    if (flightSpec != null)
                        str = !string.IsNullOrEmpty(flightSpec.MagicStringWithTime) ? flightSpec.MagicStringWithTime : "???";
                    // Calculation runs first; its log is then completed with the fuel data before
                    // the overload check reads it.
                    IFlightLog flightLog = this.PrepareToUploadFlight(flightSpec, this.PerformCalculation(flightSpec));
                    string uploadReason;
                    // A rejected upload becomes an exception whose message is the reason. The
                    // general handler below turns it into a fail status such as "Flight: X - No
                    // valid flight - overloaded with ...".
                    if (!this.ShouldUploadAfterCalculation(flightSpec, flightLog, out uploadReason))
                        throw new Exception(uploadReason);
                    // A false result means the upload error was already logged inside
                    // `UploadFlight`. It is reported as a failure without an exception.
                    if (this.UploadFlight(flightSpec, flightLog))
                        this.RaiseUpdateJobStatusEvent(UpdateJobStatusType.CompleteRecalculationJob, listOfFlight.JobId, string.Format("Flight: {0} -  Recalculated and uploaded to CrewBriefing", str), listOfFlight.SW);
                    else
                        this.RaiseUpdateJobStatusEvent(UpdateJobStatusType.FailRecalculationJob, listOfFlight.JobId, string.Format("Flight: {0} - See ASAutoRecalcService log", str), listOfFlight.SW);
                }
                catch (ASFlightException ex)
                {
                    // The status text points to the log, while the progress event carries the real
                    // message. Calculation errors never arrive here as `ASFlightException`,
                    // because `PerformCalculation` rewraps them.
                    this.RaiseUpdateJobStatusEvent(UpdateJobStatusType.FailRecalculationJob, listOfFlight.JobId, string.Format("Flight: {0} - Throw an ASFlightException - see ASAutoRecalcService log", str), listOfFlight.SW);
                    this.RaiseProgressEvent(str, string.Format("Skip flight: '{0}' ", ex.Message));
                }
                catch (Exception ex)
                {
                    this.RaiseUpdateJobStatusEvent(UpdateJobStatusType.FailRecalculationJob, listOfFlight.JobId, string.Format("Flight: {0} - {1}", str, ex.Message), listOfFlight.SW);
                    this.RaiseProgressEvent(str, string.Format("Skip flight: '{0}' ", ex.Message));
                }
            }
            // With a non-empty list the stop file was already checked before every job. An empty
            // list gets one check, so a pending stop request still ends the run.
            if (this.m_ListOfFlights.Count<IERecalcFlightSpecification>() != 0)
                return;
            this.StoppingOfAutoRecalcControllerRequested();
        }

        /// <summary>
        /// Sets the signoff method to PPS unless the signature feature setting is Hide. It then
        /// asks the completion engine to fill OFP fuel data from the specification into the log,
        /// and returns the same log object it was given.
        /// </summary>
        private IFlightLog PrepareToUploadFlight(EFlightSpecification flightSpec, IFlightLog flightLog)
        {
            if (!ConfigurationHelper.GetConfiguration(this.m_User).Features.SignatureSetting.Equals(SignatureSettings.Hide))
                flightSpec.SignatureSignoffMethod = ESignatureSignoffMethodType.PPS;
            this.m_FlightDataCompleterEngine.GetAndFillData(FillerDataTypes.OFPFuel, flightSpec, flightLog, null);
            return flightLog;
        }

        /// <summary>
        /// Builds the specification in a fixed order. The FLT text is parsed and converted, which
        /// includes validation. The application version is stamped, the next-leg specification is
        /// built, and then the alternate routes are looked up. An empty FLT string is rejected
        /// before any parsing.
        /// </summary>
        private EFlightSpecification PrepareToRecalculateFlight(IERecalcFlightSpecification recalcFlight, int numberOfFlight, int numberOfFlights)
        {
            this.RaiseProgressEvent("???", string.Format("Prepare to recalculate - Flight {0} of {1}", numberOfFlight, numberOfFlights));
            EFlightSpecification flightSpecification = null;
            if (!string.IsNullOrEmpty(recalcFlight.OldFlightFLT))
            {
                FLTFile fltFile = new FLTFileReader().GetFLTFileFromString(recalcFlight.OldFlightFLT);
                flightSpecification = this.ConvertToFlightSpec(fltFile, this.m_User, recalcFlight);
                flightSpecification.ApplicationVersion = this.m_AppVersion;
                NextLegFlightListHandler.BuildNextLegSpecification(this.m_User, flightSpecification);
                this.FindRouteForFlight(flightSpecification, recalcFlight);
            }
            else
                throw new Exception("Unknown error occurred receiving flight (FLTstring is null)!");
            if (flightSpecification == null)
                throw new Exception("Unknown error while converting to FlightSpecification!");
            // `Enum.Parse` of the member's own name gives back the same member, so the footer is
            // the decimal text of the underlying value of `AutoUploadSchedule`.
            flightSpecification.FooterTextPart = string.Format("{0}", (int)Enum.Parse(typeof(PPSCalcUploadType), PPSCalcUploadType.AutoUploadSchedule.ToString()));
            return flightSpecification;
        }

        /// <summary>
        /// Every failure reaches the caller as a plain `Exception` with a readable message. The
        /// original exception and its type survive only in the log.
        /// </summary>
        private IFlightLog PerformCalculation(EFlightSpecification flightSpec)
        {
            try
            {
                this.RaiseProgressEvent(flightSpec.MagicStringWithTime, "Recalculating flight");
                return this.CalculateFlight(flightSpec);
            }
            catch (ASDataAccessException ex)
            {
                string message = "An error occured while trying to access data. Please check if user data has been succesfully located at correct data paths.";
                this.m_log.CriticalError(message, ex);
                throw new Exception(message);
            }
            catch (Exception ex)
            {
                // The placeholders are swapped in the call: the flight tag is argument {1} and the
                // account name is argument {0}.
                string message = string.Format("FLight: {1} - An error occured during flight recalculation for account: {0} \n \r", this.m_User.CurrentAccount.Name, flightSpec.MagicStringWithTime);
                this.m_log.CriticalError(message, ex);
                throw new Exception(message);
            }
        }

        /// <summary>
        /// Allows a single retry: the first `ASFlightLogCalculationException` is logged and the
        /// loop asks the factory for a calculator again, while a second one is rethrown. Parser
        /// failures and any other exception are rethrown at once, without a retry.
        /// </summary>
        private IFlightLog CalculateFlight(EFlightSpecification flightSpec)
        {
            bool flag = false;
            while (true)
            {
                try
                {
                    // Calculated along the specification's own main route, with the
                    // AutoUploadSchedule calculation type.
                    return this.GetFlightCalculator(flightSpec).CalculateFlightLog(flightSpec, flightSpec.FlightRoute, EFlightCalculationType.AutoUploadSchedule);
                }
                catch (ASFlightLogCalculationException ex)
                {
                    if (!flag)
                    {
                        flag = true;
                        this.m_log.Info("Flight calculation error occoured, trying to restart PPS exe", ex);
                    }
                    else
                    {
                        this.m_log.Info("Flight calculation error occoured", ex);
                        throw;
                    }
                }
                catch (ASFlightParserException ex)
                {
                    this.m_log.CriticalError("Error during parsing of flightlog result", ex);
                    throw;
                }
                catch (Exception ex)
                {
                    this.m_log.CriticalError("Flight calculation error occoured", ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// Always requests the PPS calculator type; the specification is handed to the factory as
        /// well.
        /// </summary>
        private IFlightCalculator GetFlightCalculator(EFlightSpecification flightSpec)
        {
            return MFlightCalculatorFactory.Instance.CreateCalculator(FlightCalculatorType.PPS, flightSpec);
        }

        /// <summary>
        /// Does nothing when no one is subscribed. Handlers run synchronously on the thread that is
        /// processing the flights.
        /// </summary>
        private void RaiseProgressEvent(string flight, string message)
        {
            if (this.ProgressUpdated == null)
                return;
            this.ProgressUpdated(this, new AutoRecalcProgressEventArgs(flight, message));
        }

        /// <summary>
        /// Same pattern as `RaiseProgressEvent`: no subscribers means no work, and the stopwatch is
        /// passed through untouched.
        /// </summary>
        private void RaiseUpdateJobStatusEvent(UpdateJobStatusType jobStatusType, Guid jobId, string statusMessage, Stopwatch sw)
        {
            if (this.ProgressUpdateJobStatus == null)
                return;
            this.ProgressUpdateJobStatus(this, new AutoRecalcUpdateJobStatusEventArgs(jobStatusType, jobId, statusMessage, sw));
        }

        /// <summary>
        /// FMS upload needs both an FMS on the aircraft and `ShouldUploadFMS` on the specification;
        /// the same test is applied twice. When it holds, a counter is fetched from the service and
        /// replaces the "$UniqueFMSId$" token in the main log text before upload. Only a `Failure`
        /// result returns false; any other result counts as success.
        /// </summary>
        private bool UploadFlightToCrewBriefing(IFlightLog log, EFlightSpecification flightSpec)
        {
            if (log.Parrent.Aircraft.FMS != null && (log.Parrent as EFlightSpecification).ShouldUploadFMS)
            {
                this.m_log.Info("Fixing FMS upload ident");
                // The service is disposed as soon as the counter has been read and substituted.
                using (IPPSToCrewBriefingService crewBriefingService = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                {
                    short num = crewBriefingService.GetUniqueFspUploadNumberCounter(this.m_User);
                    log.MainLogContent.MainlogFileContent = log.MainLogContent.MainlogFileContent.Replace("$UniqueFMSId$", num.ToString());
                }
            }
            PPS8CBFlightlogUploader flightlogUploader = new PPS8CBFlightlogUploader();
            flightlogUploader.CurrentUser = this.m_User;
            if (log.Parrent.Aircraft.FMS != null && (log.Parrent as EFlightSpecification).ShouldUploadFMS)
            {
                this.m_log.Debug("Enabling FMS upload");
                flightlogUploader.IsFMSUploadEnabled = true;
            }
            else
            {
                this.m_log.Debug("Disabling FMS upload");
                flightlogUploader.IsFMSUploadEnabled = false;
            }
            if (flightlogUploader.UploadFlightlog(log as EFlightLog).Result == CBUploadResult.Failure)
            {
                this.m_log.CriticalError("Failed to upload flight to CB");
                return false;
            }
            this.m_log.Info("Succesfully uploaded flight to CB");
            return true;
        }

        /// <summary>
        /// Runs on the worker thread once the worker is started, executing queued jobs in FIFO
        /// order until the queue is empty. An exception from a job ends the loop and leaves the
        /// rest of the queue in place.
        /// </summary>
        private void AdditionalCalculationsWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            IAdditionalCalculation result;
            while (this.m_additionalJobs.TryDequeue(out result))
                result.Execute();
        }

        /// <summary>
        /// Expects `UserState` to be a `CAdditionalCalculationJobState`; any other object makes the
        /// cast throw. It forwards the job's tag and message as an ordinary progress event.
        /// </summary>
        private void AdditionalCalculationsWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            CAdditionalCalculationJobState additionalCalculationJobState = (CAdditionalCalculationJobState)e.UserState;
            this.RaiseProgressEvent(additionalCalculationJobState.MagicString, additionalCalculationJobState.Message);
        }

        /// <summary>
        /// Writes the current local short date and short time to `Signal.win` in the temp
        /// communications folder, replacing any earlier content. It returns true whenever the write
        /// does not throw; a write failure propagates to the caller.
        /// </summary>
        protected bool createSignalWin()
        {
            System.IO.File.WriteAllText(this.getSignalWinFileName(), string.Format("{0} {1}", DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString()));
            return true;
        }

        protected string getSignalWinFileName()
        {
            return System.IO.Path.Combine(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder.Path, "Signal.win");
        }

        /// <summary>
        /// Builds an account with id 1 from the ICAO id and name, with "." as its initial
        /// directory. That directory is then replaced by the shared data directory the settings
        /// derive from the account. The user name is "ASAutoUploadUser_" followed by the given
        /// name. This method is virtual, so subclasses can supply a different user.
        /// </summary>
        protected virtual IUser CreateUserFromPPSName(string ppsName, string icaoId)
        {
            EAccount eaccount = new EAccount(1L, icaoId, ppsName, new ASDirectory("."), false);
            ASDirectory sharedDataDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(eaccount);
            eaccount.Path = sharedDataDir;
            return new EUser(1L, new EUserName("ASAutoUploadUser_" + ppsName), "####", eaccount);
        }

        /// <summary>
        /// Logs the received route, then validates the FLT file against the "CrewBriefing" source,
        /// which yields the specification. A null result counts as success, while any error code
        /// other than None aborts the conversion. Taxi data is recalculated on the specification
        /// before `ValidateFlightSpec` inspects it.
        /// </summary>
        private EFlightSpecification ConvertToFlightSpec(FLTFile FLTFile, IUser user, IERecalcFlightSpecification recalcFlight)
        {
            EFlightSpecification specification = null;
            MFlightFLTLoader mflightFltLoader = new MFlightFLTLoader(user);
            this.RaiseProgressEvent(FLTFile.MagicStringWithTime(), "Convert to flightspecification...");
            this.ShowReceivedRoute(FLTFile);
            FlightSpecificationErrorResult result = mflightFltLoader.ValidateFLTFile(FLTFile, "CrewBriefing", out specification, recalcFlight);
            if (result != null && result.ErrorCode != FlightSpecificationErrorCode.None)
                throw new Exception(string.Format("Error converting FLT to flightspecification. ErrorCode: {0} - ErrorString: {1}", result.ErrorCode, result.ErrorString));
            ASConfiguration.EApplication.UserInstance(user).TaxiManager.Recalculate(specification);
            this.ValidateFlightSpec(specification);
            return specification;
        }

        /// <summary>
        /// An invalid flight level is corrected rather than rejected. It is replaced by the initial
        /// level computed from the departure and destination, marked as Auto, and flagged for
        /// initialisation. FMS provider settings and the general validity checks, by contrast,
        /// throw with the error code and text embedded in the message.
        /// </summary>
        private void ValidateFlightSpec(EFlightSpecification flightSpec)
        {
            if (flightSpec != null && !flightSpec.IsValidFlightLevel(flightSpec.Flightlevel))
            {
                this.m_log.WarningFormat("Flightlevel {0} is not valid - setting flightlevel to calculated initial flightlevel", flightSpec?.Flightlevel);
                int initialFlightlevel = MFlightLevelCalculator.GetInitialFlightlevel(flightSpec, flightSpec.DepartureAirport, flightSpec.DestinationAirport, false);
                flightSpec.SetFlightLevel(initialFlightlevel, EFlightLevelSource.Auto);
                this.m_log.Debug("Setting ShouldInitializeFlightlevel to true");
                flightSpec.ShouldInitializeFlightlevel = true;
            }
            if (!FMSProviderHandler.ValidateFMSProviderSettings(flightSpec, this.UserSettings))
                throw new Exception(string.Format("FlightSpecification is not valid. ErrorCode: {0} - ErrorString: {1}", FlightSpecificationErrorCode.ErrorFMSProviders, FlightSpecificationErrorTexts.ErrorFMSProviders));
            if (!flightSpec.IsValid || !flightSpec.IsLocalFlightValid)
            {
                string validationError = flightSpec.GetValidationError();
                throw new Exception(string.Format("FlightSpecification is not valid. ErrorCode: {0} - ErrorString: {1}", 10000, validationError));
            }
        }

        /// <summary>
        /// Catches every exception, logs it with a message suited to its type, and returns false.
        /// As a result, upload errors never reach the loop's exception handlers. The original and
        /// calculated routes are logged before the upload is tried.
        /// </summary>
        private bool UploadFlight(EFlightSpecification flightSpec, IFlightLog flightLog)
        {
            bool flag = false;
            try
            {
                this.RaiseProgressEvent(flightSpec.MagicStringWithTime, "Uploading to Crew Briefing");
                this.ShowRouteAfterCalc(flightSpec.MagicStringWithTime, flightLog);
                flag = this.UploadFlightToCrewBriefing(flightLog, flightSpec);
            }
            catch (CBAddFlightException ex)
            {
                string message = string.Format("FLight: {0} - An error occured during uploading to CrewBriefing for account: {1}\n\rErrorCode: {2}\n\r{3} \n\r", flightSpec.MagicStringWithTime, this.m_User.CurrentAccount.Name, string.IsNullOrEmpty(ex.ErrorCode) ? "???" : ex.ErrorCode, ex.Message);
                this.m_log.CriticalError(message, ex);
            }
            catch (ASDataAccessException ex)
            {
                string message = "An error occured while trying to access data. Please check if user data has been succesfully located at correct data paths.";
                this.m_log.CriticalError(message, ex);
            }
            catch (Exception ex)
            {
                string message = string.Format("FLight: {1} - An error occured during uploading to CrewBriefing for account: {0} \n \r", this.m_User.CurrentAccount.Name, flightSpec.MagicStringWithTime);
                this.m_log.CriticalError(message, ex);
            }
            return flag;
        }

        /// <summary>
        /// Upload is allowed unless the log shows a negative UNDER value. UNDER is read as pounds
        /// and converted to the aircraft's weight unit, and the cast to int truncates toward zero.
        /// Example with pound units: "-150.7" gives -150, and the reason says "overloaded with
        /// 150". A missing UT or UNDER, an unparseable UNDER, or a value of exactly zero all allow
        /// the upload.
        /// </summary>
        private bool ShouldUploadAfterCalculation(EFlightSpecification flightSpec, IFlightLog iFlightLog, out string uploadReason)
        {
            bool flag1 = false;
            uploadReason = "";
            EFlightLog eflightLog = iFlightLog as EFlightLog;
            if (eflightLog != null)
            {
                ASMass mass = null;
                IMassUnit weightUnit = eflightLog.Aircraft.Type.WeightUnit;
                string ut = eflightLog.MainLogContent.MainLog.UT;
                string under = eflightLog.MainLogContent.MainLog.UNDER;
                if (!string.IsNullOrEmpty(ut) && !string.IsNullOrEmpty(under) && this.ParseToASMassValue(under, out mass))
                {
                    int num = (int)mass.In(weightUnit);
                    if (num < 0)
                        uploadReason = string.Format(FLIGHTOVERLOADED, -num, weightUnit.Abrevation, ut);
                    else
                        flag1 = true;
                }
                else
                    flag1 = true;
            }
            else
                uploadReason = NOVALIDFLIGHTLOG;
            return flag1;
        }

        /// <summary>
        /// Uses the invariant culture with `NumberStyles.Float`, which accepts a sign, a decimal
        /// point and an exponent, but not thousands separators. So "1,234" fails and the caller
        /// then allows the upload.
        /// </summary>
        private bool ParseToASMassValue(string valueString, out ASMass mass)
        {
            double result;
            if (!double.TryParse(valueString, NumberStyles.Float, CultureInfo.InvariantCulture, out result))
            {
                mass = null;
                return false;
            }
            mass = ASMass.Create<Pound>(result);
            return true;
        }

        /// <summary>
        /// Only fills an alternate route when the job names that alternate and the specification
        /// has no route for it yet. Route finding is skipped entirely without a route manager or
        /// company route repository.
        /// </summary>
        private void FindRouteForFlight(EFlightSpecification flightSpec, IERecalcFlightSpecification recalcFlight)
        {
            if (this.RouteManager == null || this.RouteManager.GetCompanyRouteRepository(this.m_User) == null)
                return;
            if (!string.IsNullOrEmpty(recalcFlight.Alt1) && flightSpec.ALT1Route == null)
            {
                this.RaiseProgressEvent(flightSpec.MagicStringWithTime, string.Format("Finding Alternate1 route - '{0}'", recalcFlight.Alt1));
                // Missing runways become empty identifiers, so the SID/STAR specification is still
                // built, without a runway constraint.
                string str1 = flightSpec.DestinationRunway == null ? string.Empty : flightSpec.DestinationRunway.Identifier;
                string str2 = flightSpec.ALT1Runway == null ? string.Empty : flightSpec.ALT1Runway.Identifier;
                IESIDSTARCalculationSpecification calculationSpecification = flightSpec.GetSidStarCalculationSpecification(str1, str2);
                Dictionary<string, List<string>> noUseSids = flightSpec.GetNoUseSids(flightSpec.DestinationAirport);
                Dictionary<string, List<string>> noUseStars = flightSpec.GetNoUseStars(flightSpec.ALT1);
                FeaturesSettings feature = ConfigurationHelper.GetConfiguration(flightSpec.User).Features;
                calculationSpecification.ShouldAlwaysConnectApproachesToStars = feature.ShouldAlwaysConnectApproachesToStarsBool;
                calculationSpecification.ShouldAddApproachEnrouteTransitionsToSTARList = feature.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
                EFlightRoute route = this.GetRoute(flightSpec, "Y", flightSpec.DestinationAirport, flightSpec.ALT1, EFlightRule.GetFlightRules(SpecificRouteType.Alternate1, flightSpec), calculationSpecification, noUseSids, noUseStars);
                if (route != null)
                {
                    flightSpec.ALT1Route = route;
                    // The route's own level is turned into a calculated level and then a legal
                    // level, and the same value is written to both the specification and the
                    // route.
                    int legalFlightLevel = MFlightLevelCalculator.GetLegalFlightLevel(MFlightLevelCalculator.CalculateFlightLevel(flightSpec, flightSpec.DestinationAirport, flightSpec.ALT1, flightSpec.ALT1Route.FlightLevel), flightSpec.Aircraft, flightSpec.DestinationAirport, flightSpec.ALT1, true);
                    flightSpec.SetFlightLevelAlt1(legalFlightLevel, EFlightLevelSource.Auto);
                    flightSpec.ALT1Route.FlightLevel = legalFlightLevel;
                }
                string message = flightSpec.ALT1Route == null ? EFlightRoute.DCTString : string.Format("{0} - {1}", flightSpec.ALT1Route.FMSId, flightSpec.ALT1Route.ATCRoute);
                this.RaiseProgressEvent(flightSpec.MagicStringWithTime, string.Format("Finding Alternate1 route - '{0}'", message));
                // No company route found: a route is created from the Alternate1 flight rules
                // through the route controller instead, after the progress message has reported
                // DCT.
                if (flightSpec.ALT1Route == null)
                    flightSpec.ALT1Route = flightSpec.ALT1FlightRouteController.CreateFlightRoute(EFlightRule.GetFlightRules(SpecificRouteType.Alternate1, flightSpec));
            }
            // The second alternate is handled the same way, and the method returns here when it is
            // not requested or already routed.
            if (string.IsNullOrEmpty(recalcFlight.Alt2) || flightSpec.ALT2Route != null)
                return;
            this.RaiseProgressEvent(flightSpec.MagicStringWithTime, string.Format("Finding Alternate2 route - '{0}'", recalcFlight.Alt2));
            IAirport airport = flightSpec.DestinationAirport;
            string str3 = flightSpec.DestinationRunway == null ? string.Empty : flightSpec.DestinationRunway.Identifier;
            // With NONJAR calculation, the second alternate's route starts from the first
            // alternate and its runway instead of the destination.
            if (flightSpec.UseNONJARCalculation)
            {
                airport = flightSpec.ALT1;
                str3 = flightSpec.ALT1Runway == null ? string.Empty : flightSpec.ALT1Runway.Identifier;
            }
            string str4 = flightSpec.ALT2Runway == null ? string.Empty : flightSpec.ALT2Runway.Identifier;
            IESIDSTARCalculationSpecification calculationSpecification1 = flightSpec.GetSidStarCalculationSpecification(str3, str4);
            Dictionary<string, List<string>> noUseSids1 = flightSpec.GetNoUseSids(airport);
            Dictionary<string, List<string>> noUseStars1 = flightSpec.GetNoUseStars(flightSpec.ALT2);
            FeaturesSettings feature1 = ConfigurationHelper.GetConfiguration(flightSpec.User).Features;
            calculationSpecification1.ShouldAlwaysConnectApproachesToStars = feature1.ShouldAlwaysConnectApproachesToStarsBool;
            calculationSpecification1.ShouldAddApproachEnrouteTransitionsToSTARList = feature1.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
            // This missed-approach option is applied only to the second alternate's specification;
            // the first alternate's specification never sets it.
            calculationSpecification1.ShouldUseMissedApproachForAlternateRoutes = feature1.ShouldUseMissedApproachForAlternateRoutesBool;
            EFlightRoute route1 = this.GetRoute(flightSpec, "Y", airport, flightSpec.ALT2, EFlightRule.GetFlightRules(SpecificRouteType.Alternate2, flightSpec), calculationSpecification1, noUseSids1, noUseStars1);
            if (route1 != null)
            {
                flightSpec.ALT2Route = route1;
                int legalFlightLevel = MFlightLevelCalculator.GetLegalFlightLevel(MFlightLevelCalculator.CalculateFlightLevel(flightSpec, airport, flightSpec.ALT2, flightSpec.ALT2Route.FlightLevel), flightSpec.Aircraft, airport, flightSpec.ALT2, true);
                flightSpec.SetFlightLevelAlt2(legalFlightLevel, EFlightLevelSource.Auto);
                flightSpec.ALT2Route.FlightLevel = legalFlightLevel;
            }
            string message1 = flightSpec.ALT2Route == null ? EFlightRoute.DCTString : string.Format("{0} - {1}", flightSpec.ALT2Route.FMSId, flightSpec.ALT2Route.ATCRoute);
            this.RaiseProgressEvent(flightSpec.MagicStringWithTime, string.Format("Finding Alternate2 route - '{0}'", message1));
            // A found company route ends the method here; otherwise a route is created from the
            // Alternate2 flight rules, as for the first alternate.
            if (flightSpec.ALT2Route != null)
                return;
            flightSpec.ALT2Route = flightSpec.ALT2FlightRouteController.CreateFlightRoute(EFlightRule.GetFlightRules(SpecificRouteType.Alternate2, flightSpec));
        }

        /// <summary>
        /// Picks the first non-null company route between the two airports. If that route has
        /// flight rules, their speed is set to the aircraft's cruise speed at the route's level.
        /// Any exception is logged at debug level and yields null, and the caller then creates a
        /// route itself.
        /// </summary>
        private EFlightRoute GetRoute(EFlightSpecification flightSpec, string iRouteTo, IAirport departureAirport, IAirport destinationAirport, IEFlightRules flightRules, IESIDSTARCalculationSpecification sidStarCalculationSpecification, Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars)
        {
            EFlightRoute eflightRoute1 = null;
            try
            {
                List<EFlightRoute> companyRoutes = this.RouteManager.GetCompanyRoutes(flightSpec.Aircraft, flightSpec.DepartureTime, departureAirport, destinationAirport, flightRules, iRouteTo, sidStarCalculationSpecification, noUseSids, noUseStars, this.m_log);
                if (companyRoutes.Count > 0)
                {
                    foreach (EFlightRoute eflightRoute2 in companyRoutes)
                    {
                        if (eflightRoute2 != null)
                        {
                            if (eflightRoute2.FlightRules != null)
                                eflightRoute2.FlightRules.Speed = AircraftExtensionMethods.GetCruiseSpeed(flightSpec.Aircraft, eflightRoute2.FlightLevel);
                            eflightRoute1 = eflightRoute2;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                this.m_log.DebugFormat("GetRoute: {0}", ex.Message);
            }
            return eflightRoute1;
        }

        /// <summary>
        /// Logs the route fields as received, with "??" for an empty ATC route, SID or STAR. The
        /// SID and STAR are format arguments {5} and {6}, placed after the three include flags.
        /// </summary>
        private void ShowReceivedRoute(FLTFile FLTFile)
        {
            string str1 = string.IsNullOrEmpty(FLTFile.ATCRoute) ? "??" : FLTFile.ATCRoute;
            string str2 = string.IsNullOrEmpty(FLTFile.SIDId) ? "??" : FLTFile.SIDId;
            string str3 = string.IsNullOrEmpty(FLTFile.STARId) ? "??" : FLTFile.STARId;
            this.m_log.InfoFormat("Flight: {0} - ATCRoute='{1}' SIDId='{5}' STARId='{6}' SIDInATCRoute={2} SIDSTARInATCRoute={3} STARInATCRoute={4}", FLTFile.MagicStringWithTime(), str1, FLTFile.IncludeSIDInATCRoute, FLTFile.IncludeSIDSTARInATCRoute, FLTFile.IncludeSTARInATCRoute, str2, str3);
        }

        /// <summary>
        /// Logs the route the log was calculated on next to the calculated ATC route, so the two
        /// can be compared when an upload is investigated.
        /// </summary>
        private void ShowRouteAfterCalc(string magicStringWithTime, IFlightLog iFlightLog)
        {
            EFlightLog eflightLog = iFlightLog as EFlightLog;
            this.m_log.InfoFormat("Flight: {0} - ATCRoute='{1}' CalculatedATCRoute='{2}'", magicStringWithTime, eflightLog.Route.ATCRoute, eflightLog.CalculatedATCRoute);
        }

        /// <summary>
        /// Only the background worker is released. The `disposing` flag guards it, so nothing is
        /// touched when this runs from a finalizer.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposing)
                return;
            BackgroundWorker additionalCalculationsWorker = this.m_additionalCalculationsWorker;
            if (additionalCalculationsWorker == null)
                return;
            additionalCalculationsWorker.Dispose();
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
