/*
 * Runs one unattended dispatch pass for a user. It fetches the scheduled flights and keeps those
 * ready for calculation. For each one it builds a flight specification, finds routes and
 * alternates, runs an optional enroute terrain analysis, calculates the flight log and adds
 * single-engine data. If the checks pass and something relevant changed, it uploads to CB and may
 * also file with AMEXSY. CalculateAndUploadFlights drives the pass and creates the shared
 * data-completion engine the later steps need. Each step writes its own code into the shared error
 * result before running, so a failure is reported against the step that caused it.
 */
using SignatureSettings = SelnoTix.Business.Configuration.Model.SignatureSettings;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.AutoUploadService;
using SelnoTix.Controller.AutoUploadService.Interfaces;
using SelnoTix.Controller.FlightDataController.AmexsyUpload;
using SelnoTix.Controller.FlightDataController.FMSProvider;
using SelnoTix.Controller.FlightDataController.NextLegFlightList;
using SelnoTix.Controller.FlightDataController.ReducedContingencyFuel;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.EnrouteTerrainAnalysis;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.Mediator.Validation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASUploadScheduleFlight;
using SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler;
using SelnoTix.Domain.ASUploadScheduleFlight.Entity;
using SelnoTix.Domain.ASUploadScheduleFlight.Manager;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.Flight;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;
using ConfigurationUtilities;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;

namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// 
    /// </summary>
    public class CAutoDispatchController
    {
        /// <summary>
        /// 
        /// </summary>
        private enum ReadyForUploadState
        {
            /// <summary>
            /// Do not upload
            /// </summary>
            DoNot = 0,
            /// <summary>
            /// Ready for upload to CrewBriefing and AMEXSY
            /// </summary>
            ReadyForCBAndAMEXSY = 1,
            /// <summary>
            /// Ready for upload to CrewBriefing
            /// </summary>
            ReadyForCB = 2
        }

        /// <summary>
        /// 
        /// </summary>
        private const string DATETIMEFORMAT = "dd-MM-yyyy HH:mm";

        /// <summary>
        /// The constants below are email subjects, progress texts and upload reasons.
        /// LOADTYPECHANGED and MELROUTERESTRICTION are format strings whose placeholders are filled
        /// in ShouldUploadFlight and IsFlightReadyToUpload; the rest are used as they stand.
        /// </summary>
        private const string FLIGHTCALCULATIONERROR = "An exception occurred during Flight Plan calculation.\nThis Flight will be skip.\n\nPlease contact technical support and provide them with the following information:\n\nSYSTEM ERROR:";
        private const string NOWIND = "Missing or too old forecast wind data";
        private const string NOPAX = "No pax";
        private const string PAX_AUTO_OFFLOADED = "PAX OFFLOADED due to EXCEEDED MASS LIMIT";
        private const string LOAD_AUTO_OFFLOADED = "CARGO OFFLOADED due to EXCEEDED MASS LIMIT";
        private const string ZFM_AUTO_OFFLOADED = "ZERO FUEL MASS OFFLOADED due to EXCEEDED MASS LIMIT";
        private const string UNDERFUELED = "Underfueled";
        private const string OVERLOADED = "Overloaded";
        private const string NOT_PAX_AUTO_OFFLOADING = "Not possible to offload PAX when using (Male, Female, Child)!";
        /// <summary>
        /// NOUPLOAD and AUTOUPLOAD are the two reasons ShouldContinuePrepareToCalculateFlight can
        /// return. PrepareToCalculateFlight throws them as the exception message, so they appear in
        /// the general-error email subject.
        /// </summary>
        private const string NOUPLOAD = "NoUpload condition meet";
        private const string AUTOUPLOAD = "AutoUpload condition not meet";
        private const string NOROUTE = "No route";
        private const string NOALT1 = "NO alternate airport ALT1";
        private const string ALT1ROUTEDIRECT = "DCT for alternate1 route";
        private const string NOALT2 = "NO alternate airport ALT2";
        private const string ALT2ROUTEDIRECT = "DCT for alternate2 route";
        private const string NOERA = "No ERA airport in ERAALT fullfilling the criteria";
        private const string NOTVALIDROUTEDISTANCE = "The route distance is less than the great circle distance";
        private const string NOTVALIDWAYPOINTSDISTANCE = "One of the waypoint distances calculated is shorter than the greatcircle distance between the waypoints";
        private const string NOTUPLOADTOAMEXSY = "Not uploading to AMEXSY";
        private const string NOTCHEAPESTVALIDROUTE = "Cheapest route NOT valid";
        private const string NONAVVALIDROUTE = "NOT NAV valid";
        private const string NONMVALIDROUTE = "NOT NM valid";
        private const string NOFLIGHTCHANGED = "Flight has not changed";
        /// <summary>
        /// EARLYTOATCFILE is part of the AMEXSY reason when the current time is still inside the
        /// prohibited filing window before STD. It is followed by the earliest allowed filing time
        /// in DATETIMEFORMAT.
        /// </summary>
        private const string EARLYTOATCFILE = "Can not ATC File Prior";
        private const string FIRSTCALCULATIONOFFLIGHT = "First calculation of flight";
        private const string CALCULATIONOFFLIGHT = "Calculation of flight";
        private const string RECALCULATIONOFFLIGHT = "Time for re-calculation of flight";
        private const string AIRCRAFTCHANGED = "Aircraft changed";
        private const string PAXCHANGED = "Number of pax has changed above allowed threshold";
        private const string CREWCHANGED = "Crew has changed";
        private const string LOADTYPECHANGED = "Load type of flight changed from {0} to {1}";
        private const string FLIGHTNOTFILED = "Flight has not been filed yet";
        private const string NOTFILEFLIGHT = "Flight not filed via to AMEXSY - 'NoFile' set in AFTNADDR.csv";
        private const string FLIGHTLEVELCHANGED = "Flight level has changed";
        private const string ROUTECHANGED = "Route has changed";
        private const string ALTERNATESCHANGED = "Alternate airport(s) changed";
        private const string NOVALIDFLIGHTLOG = "No valid flightlog";
        private const string AMEXSYFILING = "Uploading to AMEXSY";
        private const string AMEXSYFILINGDISABLED = "Uploading to AMEXSY - Filing disabled";
        private const string CBFILING = "Uploading to CrewBriefing";
        private const string NOTUPLOADTOCB = "Not uploading to CrewBriefing";
        private const string FLIGHTSTATUSNOTAUTO = "Flight does not have status AUTO!";
        private const string MELRESTRICTION = "MEL RESTRICTION DETECTED!";
        private const string MELROUTERESTRICTION = "\nFlightLevel restriction in selected {0} route(s)!";
        private const string LIMITOATEXCEEDED = "The Outside Air Temperature <OAT> is equal to or below the limit <LimitOAT>";
        private const string NOCREWOFTYPEPILOT = "Pilot in Command property is missing";
        private const string MISSINGREG = "'REG/' in item 18 of FPL is missing";
        private const string UPLOADTOAMEXSYNOTPOSSIBLE = "Upload to AMEXSY not possible";
        private const string SINGLEENGINEOPS = "Single Engine Ops Error";
        private const string SOMEATCITEM18FIELDSAREIIVALID = "Some ATC Item 18 field(s) contain invalid data";
        private const string UPLOADPOSSIBLE = "Upload not possible";
        private const string NOTVALIDROUTE = "Route not valid";
        private const string FLIGHTRULEY = "Flight rule: Y";
        private const string YROUTEMISSING = "Missing VFR";
        private const string FLIGHTRULEZ = "Flight rule: Z";
        private const string ZROUTEMISSING = "Missing IFR";
        private const string ENROUTETERRAINANALYSISNOENDPOINT = "EnrouteTerrain analysis failed (No end point found)";
        private const string ENROUTETERRAINANALYSISFAILED = "EnrouteTerrain Analysis failed";
        private const string ENROUTETERRAINANALYSIS_DECREASE_TAKEOFFMASSLIMIT = "EnrouteTerrain Analysis decreased TakeOffMassLimit";

        /// <summary>
        /// 
        /// </summary>
        private ASLog m_log = ASLogManager.Instance.GetLogger(typeof(CAutoDispatchController));
        /// <summary>
        /// 
        /// </summary>
        private CAmexsyUploadController m_amexsyUploadController;
        /// <summary>
        /// 
        /// </summary>
        private string m_AppVersion;
        /// <summary>
        /// 
        /// </summary>
        private IUserSettings m_UserSettings;
        /// <summary>
        /// 
        /// </summary>
        private IScheduledFlightSource m_FlightSource;
        /// <summary>
        /// 
        /// </summary>
        private ASInterfaces.UserInterfaces.IUser m_User;
        /// <summary>
        /// 
        /// </summary>
        SelnoTix.Domain.ASRoute.MRouteManager m_RouteManager = null;
        /// <summary>
        /// 
        /// </summary>
        private IMRunwaySelectionManager m_RunwaySelectionManager;
        /// <summary>
        /// 
        /// </summary>
        private MFlightDocumentManager m_DocumentMananger;
        /// <summary>
        /// 
        /// </summary>
        global::ASInterfaces.UserInterfaces.IUserLicense m_UserLicense = null;
        /// <summary>
        /// 
        /// </summary>
        Domain.ASFlight.Entity.FlightSpecification.DataFilling.FlightDataCompletionEngine m_FlightDataCompleterEngine = null;
        /// <summary>
        /// 
        /// </summary>
        private ASInterfaces.ManagerInterfaces.IMFlightNoUploadsManager m_FlightNoUploadManager;
        /// <summary>
        /// 
        /// </summary>
        private ASInterfaces.ManagerInterfaces.IMFlightAutoUploadManager m_FlightAutoUploadManager;
        /// <summary>
        /// 
        /// </summary>
        private MSendEmailManager m_EmailManager;
        /// <summary>
        /// 
        /// </summary>
        private string m_StopController;
        /// <summary>
        /// 
        /// </summary>
        private ECrewMember m_Dispatcher = null;
        /// <summary>
        /// 
        /// </summary>
        private bool m_ViaNotViaAvailable = true;

        /// <summary>
        /// 
        /// </summary>
        public event AutoDispatchProgressEventHandler ProgressUpdated;

        /// <summary>
        /// 
        /// </summary>
        /// <param name="user"></param>
        /// <param name="appVersion"></param>
        /// <param name="userSettings"></param>
        /// <param name="source"></param>
        /// <param name="emailManager"></param>
        /// <param name="stopJobName"></param>
        public CAutoDispatchController(ASInterfaces.UserInterfaces.IUser user, string appVersion, IUserSettings userSettings, IScheduledFlightSource source, MSendEmailManager emailManager, string stopJobName)
        {
            m_AppVersion = appVersion;
            m_FlightSource = source;
            m_User = user;
            // m_User is assigned before GetDispatcher runs because GetDispatcher reads the current
            // account and user name from it. Calling it earlier would raise an exception that
            // GetDispatcher catches and logs, leaving the dispatcher null for every flight of the
            // pass.
            m_Dispatcher = GetDispatcher();
            // One AMEXSY upload controller is created here and reused for every flight.
            // UploadFlightToAMEXSY sets its CurrentUser before each upload, and
            // ShouldUploadAfterCalculation asks it for the filing type per aircraft.
            m_amexsyUploadController = new SelnoTix.Controller.FlightDataController.AmexsyUpload.CAmexsyUploadController(new SelnoTix.Controller.FlightDataController.AmexsyUpload.AMEXSYUploader());
            // The no-upload and auto-upload managers are only read by
            // ShouldContinuePrepareToCalculateFlight, and which one is used depends on the
            // AutoUploadFilterType setting.
            m_FlightNoUploadManager = new SelnoTix.Domain.ASFlight.Mediator.MFlightNoUploadsManager(m_User);
            m_FlightAutoUploadManager = new SelnoTix.Domain.ASFlight.Mediator.MFlightAutoUploadManager(m_User);
            m_EmailManager = emailManager;
            m_StopController = stopJobName;
            m_UserSettings = userSettings;
            // The as cast yields null when the configured route manager is of another type.
            // FindRouteForFlight and SetStandardAlternateATCRoute check RouteManager for null and
            // then skip all route work, leaving the loaded routes untouched.
            m_RouteManager = ASConfiguration.EApplication.UserInstance(m_User).RouteManager as SelnoTix.Domain.ASRoute.MRouteManager;
            m_RunwaySelectionManager = ASConfiguration.EApplication.UserInstance(m_User).RunwaySelectionManager;
            m_DocumentMananger = new MFlightDocumentManager(m_User);
            // The license is fetched once per controller. FindRouteForFlight only reads its
            // RunwayToRunway module flag, to decide whether preferred runways are chosen before
            // the route search.
            m_UserLicense = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(m_User, false);
            m_log.DebugFormat("CAutoDispatchController: {0}", m_User.UserName);
        }

        /// <summary>
        /// 
        /// </summary>
        private SelnoTix.Domain.ASRoute.MRouteManager RouteManager
        {
            get { return m_RouteManager; }
        }

        /// <summary>
        /// 
        /// </summary>
        private IMRunwaySelectionManager RunwaySelectionManager
        {
            get { return m_RunwaySelectionManager; }
        }

        /// <summary>
        /// 
        /// </summary>
        private global::ASInterfaces.UserInterfaces.IUserLicense UserLicense
        {
            get { return m_UserLicense; }
        }

        /// <summary>
        /// 
        /// </summary>
        private MSendEmailManager EmailManager
        {
            get { return m_EmailManager; }
        }

        /// <summary>
        /// 
        /// </summary>
        private ScheduledFlightPlanningSettings ScheduledFlightPlanningSettings
        {
            // No copy is kept in this class. Each access asks ConfigurationHelper for the user's
            // configuration again, so the many reads in IsFlightReadyToUpload and
            // ShouldUploadFlight each go through that call.
            get { return ConfigurationHelper.GetConfiguration(m_User).ScheduledFlightPlanning; }
        }

        /// <summary>
        /// 
        /// </summary>
        private IUserSettings UserSettings
        {
            get { return m_UserSettings; }
        }

        /// <summary>
        /// 
        /// </summary>
        private void StoppingOfAutoDispatchControllerRequested()
        {
            // A stop is requested by creating a file at the path in m_StopController. The file is
            // deleted so the request is used once. If the delete fails, stoppingRequested stays
            // false, the error is only logged and the pass goes on.
            bool stoppingRequested = false;
            try
            {
                if (!string.IsNullOrEmpty(m_StopController) && File.Exists(m_StopController))
                {
                    File.Delete(m_StopController);
                    m_log.Info("Stopping of service requested.....");
                    stoppingRequested = true;
                }
            }
            catch (Exception ex)
            {
                m_log.FatalError("Error occurred while stopping: {0}\n\r{1}", ex);
            }
            finally
            {
                // The exception is raised in the finally block, outside the try, so the catch
                // above cannot swallow it. In CalculateAndUploadFlights the call sits before the
                // per-flight try, so the exception leaves the method and ends the whole pass.
                if (stoppingRequested)
                    throw new ApplicationException("Stopping of service requested.....");
            }
        }

        /// <summary>
        /// 
        /// </summary>
        private void UploadUserInfo()
        {
            // A failure of the user-info upload is only logged as a warning, so an unreachable
            // service does not stop the dispatch pass from starting.
            try
            {
                using (SelnoTix.Foundation.ASWebServices.Interfaces.IPPSToCrewBriefingService service = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                {
                    service.SaveUserInfo();
                }
            }
            catch (Exception ex)
            {
                m_log.Warning("Unable to save user info to tray log.", ex);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        public void CalculateAndUploadFlights()
        {
            // Email settings are refreshed at the start of every pass, before any step can send a
            // message for a flight.
            EmailManager.UpdateEmailSettings();
            // Upload user info
            UploadUserInfo();

            RaiseProgressEvent("", string.Format("Downloading flights - Account: ({0})  User: ({1})", m_User.CurrentAccount.Name, m_User.UserName.UserName));
            // Hent alle auto-kald fly
            CScheduledFlightAutoCollection allMyScheduledFlightAutos = m_FlightSource.GetScheduledFlights(m_User);

            // Two collections are kept: all fetched flights, which PrepareToCalculateFlight
            // receives, and the subset ready for upload, which is the one actually iterated.
            RaiseProgressEvent("", "Preparing calculation");
            // Vis kun de fly som er klar til beregning
            CScheduledFlightAutoCollection allMyScheduledFlightAutosReadyForCalculation = allMyScheduledFlightAutos.GetFlightsReadyForUpload();

            // Opdater user interface
            RaiseProgressEvent("", string.Format("Found {0} flights, {1} will be calculated", allMyScheduledFlightAutos.Count(), allMyScheduledFlightAutosReadyForCalculation.Count()));

            // Opsæt regler for udfyldning af data - Hvilke felter som bruger skal skrive i og hvilke felter som skal udfyldes automatisk
            m_FlightDataCompleterEngine = new FlightDataCompletionEngine(m_User);
            // The engine is created per pass and stored in m_FlightDataCompleterEngine.
            // PrepareToCalculateFlight, PrepareToUploadFlight, IsFlightReadyToUpload and
            // ProcessMainlogData all call it without a null check, so it has to exist before the
            // loop starts.
            m_FlightDataCompleterEngine.SetupDefaultFillers();

            // The total counts only flights ready for calculation and feeds the "Flight n of m"
            // progress text. numberOfFlight is incremented as the first statement in the try, so a
            // skipped flight still advances the counter.
            int totalNumberOfFlights = allMyScheduledFlightAutosReadyForCalculation.Count();
            int numberOfFlight = 0;

            // Gennemløb alle fly og kald op som altid
            foreach (IEScheduledFlightAuto flight in allMyScheduledFlightAutosReadyForCalculation.Items)
            {
                // Check if PPS is shutting down
                StoppingOfAutoDispatchControllerRequested();

                // Each flight starts with a fresh result in the OK state. The stop check just
                // above runs outside the try, so a stop request ends the pass instead of skipping
                // one flight.
                FlightSpecificationErrorResult errorResult = new FlightSpecificationErrorResult()
                {
                    ErrorCode = FlightSpecificationErrorCode.OK,
                    ErrorString = string.Empty,
                    ErrorOccurred = false
                };
                try
                {
                    numberOfFlight++;
                    AutoDispatchNonValidRoutes nonValidRoutes = null;
                    // When PrepareToCalculateFlight returns with ErrorOccurred set, flightSpec is
                    // null. That is why each step below tests the flag before its result is used
                    // and reports through ReportCalculationError with no exception.
                    var flightSpec = PrepareToCalculateFlight(flight, allMyScheduledFlightAutos, numberOfFlight, totalNumberOfFlights, out nonValidRoutes, ref errorResult);
                    if (errorResult.ErrorOccurred)
                    {
                        ReportCalculationError(flight, errorResult, null);
                        continue;
                    }

                    // With terrain analysis switched off, this returns a new result with the
                    // default State. When it returns null, ErrorOccurred is already set, and the
                    // check below stops the null from being read.
                    EnrouteTerrainAnalysisResult enrouteTerrainAnalysisResult = PerformEnrouteTerrainAnalysis(flight, flightSpec, ref errorResult);
                    if (errorResult.ErrorOccurred)
                    {
                        ReportCalculationError(flight, errorResult, null);
                        continue;
                    }

                    // A decreased take-off mass limit is not treated as a failure. An email
                    // carries both the take-off and the terrain messages, and the flight continues
                    // to the full calculation.
                    if (enrouteTerrainAnalysisResult.State == EnrouteTerrainAnalysisResultStateTypes.DecreaseTakeOffMassLimit)
                    {
                        string subject = ENROUTETERRAINANALYSIS_DECREASE_TAKEOFFMASSLIMIT;
                        string message = enrouteTerrainAnalysisResult.GetMessage(EnrouteTerrainAnalysisResultMessageTypes.Takeoff);
                        string message1 = enrouteTerrainAnalysisResult.GetMessage(EnrouteTerrainAnalysisResultMessageTypes.EnrouteTerrains);
                        string magicString = string.IsNullOrEmpty(flight.MagicString) ? "???" : flight.MagicString;
                        string std = flight.Std.ToString(DATETIMEFORMAT);
                        EmailManager.SendEmail(ASEmailTypes.EMailEnrouteTerrainAnalysisTOMassDecreased, String.Format("{0} - {1}", subject, magicString), String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}\n\n{3}", magicString, std, message, message1));
                    }

                    // PerformCalculation reports failure by throwing, not through errorResult. Its
                    // exceptions reach the catch blocks at the end of the loop, which report them
                    // using the code the last step left in errorResult.
                    var flightLog = PerformCalculation(flight, flightSpec, EFlightCalculationType.Full, ref errorResult);
                    if (errorResult.ErrorOccurred)
                    {
                        ReportCalculationError(flight, errorResult, null);
                        continue;
                    }

                    // A single-engine error only sends an email; the flight still proceeds. The
                    // result's PdfPath is passed to the upload, and an empty path means no
                    // single-engine report is uploaded to CB.
                    var singleEngineOpsResult = PerformSingleEngineOps(flightSpec, flightLog, ref errorResult);
                    if (singleEngineOpsResult.State == AutoDispatchSingleEngineOpsState.Error)
                    {
                        string subject = SINGLEENGINEOPS;
                        string message = String.Format("An error occured during generation - {0}", singleEngineOpsResult.ErrorMessage);
                        string magicString = string.IsNullOrEmpty(flight.MagicString) ? "???" : flight.MagicString;
                        string std = flight.Std.ToString(DATETIMEFORMAT);
                        EmailManager.SendEmail(ASEmailTypes.EMailMissingSingleEngingeGenerationData, String.Format("{0} - {1}", subject, magicString), String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}", magicString, std, message));
                    }

                    // PrepareToUploadFlight adds the offload warnings and fills the remaining
                    // mainlog data. It runs before ShouldUploadAfterCalculation, whose readiness
                    // checks email those warnings.
                    flightLog = PrepareToUploadFlight(flight, flightSpec, flightLog, ref errorResult);
                    if (errorResult.ErrorOccurred)
                    {
                        ReportCalculationError(flight, errorResult, null);
                        continue;
                    }

                    string notUploadReason = "";
                    ReadyForUploadState uploadTo = ShouldUploadAfterCalculation(flight, flightSpec, flightLog, out notUploadReason);
                    if (uploadTo == ReadyForUploadState.DoNot)
                    {
                        // A DoNot decision becomes an exception carrying Error4500. The generic
                        // catch below passes it to ReportCalculationError, which sends nothing for
                        // that code and only raises the "Skip flight" progress event. Any specific
                        // reason has already been emailed by IsFlightReadyToUpload, and an
                        // unchanged flight gets no email at all.
                        errorResult.ErrorCode = FlightSpecificationErrorCode.Error4500;
                        errorResult.ErrorString = notUploadReason;
                        errorResult.ErrorOccurred = false;
                        throw new Exception(notUploadReason);
                    }

                    // Here uploadTo is ReadyForCB or ReadyForCBAndAMEXSY. UploadFlight throws
                    // ASFlightException when either upload reports a failure, and the first catch
                    // below handles it.
                    UploadFlight(flight, flightSpec, flightLog, singleEngineOpsResult.PdfPath, uploadTo);
                }
                catch (ASFlightException ex)
                {
                    // Upload failures from UploadFlight, which have already been emailed there,
                    // and calculation errors arrive here. Only an
                    // ASFlightErrorCalculationException sends an email from this block, with the
                    // exception text as the system-error detail.
                    string notUploadSubject = "System error";
                    string extendedNotUploadReason = notUploadSubject + " - " + ex.Message;
                    string magicString = string.IsNullOrEmpty(flight.MagicString) ? "???" : flight.MagicString;

                    if (ex is ASFlightErrorCalculationException)
                    {
                        notUploadSubject = "Calculation error";
                        string std = flight.Std.ToString(DATETIMEFORMAT);
                        EmailManager.SendEmail(ASEmailTypes.EMailCalculationError, "Skip flight - " + notUploadSubject + " - " + magicString, "Flight <" + magicString + "> DOF/STD: " + std + "\n\nAn exception occurred during Flight Plan calculation.\nThis Flight will be skip.\n\nPlease contact technical support and provide them with the following information:\n\nSYSTEM ERROR:\n" + ex.Message);
                    }
                    else
                    {
                        // Every occurrence of "AMEXSY" in the skip text gets "CrewBriefing and "
                        // in front of it. When AMEXSY filing fails, UploadFlight throws before the
                        // CB upload starts, so neither upload took place for that flight.
                        extendedNotUploadReason = extendedNotUploadReason.Replace("AMEXSY", "CrewBriefing and AMEXSY");
                    }

                    RaiseProgressEvent(flight.MagicString, "Skip flight: '" + extendedNotUploadReason + "' ");
                    // The log entry carries the numeric code still held in errorResult, which
                    // names the last step started for this flight. It may differ from the
                    // exception's origin.
                    m_log.Warning(String.Format("{0}Skip flight <{1}>{2}##ErrorCode: {3}{4}##ErrorMessage: {5}", Environment.NewLine, magicString, Environment.NewLine, (int)errorResult.ErrorCode, Environment.NewLine, errorResult.ErrorString), ex);
                }
                catch (Exception ex)
                {
                    // Every other exception ends up here, including the ones thrown on purpose
                    // with Error250, Error3800 or Error4500. ReportCalculationError chooses the
                    // email from the code errorResult holds at this point and uses the exception
                    // message as the text.
                    ReportCalculationError(flight, errorResult, ex);
                }
            } // Slut på gennemløb alle fly og kald op som altid

            // Stop controller if no flight for calculation
            if (allMyScheduledFlightAutosReadyForCalculation.Items.Count == 0)
                StoppingOfAutoDispatchControllerRequested();
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flight"></param>
        /// <param name="errorResult"></param>
        /// <param name="ex"></param>
        private void ReportCalculationError(IEScheduledFlightAuto flight, FlightSpecificationErrorResult errorResult, Exception ex)
        {
            // A missing MagicString is shown as "???" so the subject and body always name
            // something. The same fallback is used throughout the class.
            string magicString = string.IsNullOrEmpty(flight.MagicString) ? "???" : flight.MagicString;
            string std = flight.Std.ToString(DATETIMEFORMAT);
            // The exception text wins over errorResult.ErrorString. A thrown reason such as
            // NOROUTE or AUTOUPLOAD is therefore shown instead of the generic step description
            // stored in the result.
            string errorMessage = ex != null ? ex.Message : errorResult.ErrorString;
            // Codes 100, 200, 3405, 251, 250 and 5000 each send their own email type. Codes 3800
            // and 4500 send nothing, because the code that set them has already emailed. Every
            // other code is only logged as a warning. EmailManager is called with ?., so a missing
            // manager just suppresses the mails.
            string message = String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}", magicString, std, errorMessage);

            // Notice: Only report the error below (To avoid spam), all other caught errors will be logged

            // No FIR Airport
            if (errorResult.ErrorCode == FlightSpecificationErrorCode.Error100)
                EmailManager?.SendEmail(ASEmailTypes.EMailNoFIR, string.Format("Skip flight - No FIR in User airport - {0}", magicString), message);
            // Tail not found
            else if (errorResult.ErrorCode == FlightSpecificationErrorCode.Error200)
                EmailManager?.SendEmail(ASEmailTypes.EMailTailNotFound, string.Format("Skip flight - No aircraft - {0}", magicString), message);
            // No route
            else if (errorResult.ErrorCode == FlightSpecificationErrorCode.Error3405)
                EmailManager?.SendEmail(ASEmailTypes.EMailRouteNotFound, string.Format("Skip flight - No route - {0}", magicString), message);
            // FMSProvider incorrect setup
            else if (errorResult.ErrorCode == FlightSpecificationErrorCode.Error251)
                EmailManager?.SendEmail(ASEmailTypes.EMailInvalidFMSProvider, string.Format("Skip flight - Invalid FMS Provider settings - {0}", magicString), message);
            // GeneralException
            else if (errorResult.ErrorCode == FlightSpecificationErrorCode.Error250)
                EmailManager?.SendEmail(ASEmailTypes.EMailGeneralError, string.Format("Skip flight - {1} - {0}", magicString, errorMessage), message);
            // Exception + Output
            else if (errorResult.ErrorCode == FlightSpecificationErrorCode.Error3800 || errorResult.ErrorCode == FlightSpecificationErrorCode.Error4500)
            {
            }
            else if (errorResult.ErrorCode == FlightSpecificationErrorCode.Error5000)
                EmailManager?.SendEmail(ASEmailTypes.EMailEnrouteTerrainAnalysisFailed, string.Format("Skip flight - {1} - {0}", magicString, ENROUTETERRAINANALYSISFAILED), message);
            else
            {
                // Codes outside the emailed set land here. For example, if building the next-leg
                // specification throws, the result still holds Error2800 and the skip is only
                // logged.
                m_log.Warning(String.Format("{0}Skip flight <{1}>{2}##ErrorCode: {3}{4}##ErrorMessage: {5}", Environment.NewLine, magicString, Environment.NewLine, (int)errorResult.ErrorCode, Environment.NewLine, errorResult.ErrorString), ex);
            }

            // The progress event is raised for every code, including the silent ones, so the UI
            // always gets the skip reason.
            RaiseProgressEvent(magicString, String.Format("Skip flight: '{0}' ", errorMessage));
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="autoFlight"></param>
        /// <param name="flightSpec"></param>
        /// <param name="flightLog"></param>
        /// <param name="errorResult"></param>
        /// <returns></returns>
        private IFlightLog PrepareToUploadFlight(IEScheduledFlightAuto autoFlight, EFlightSpecification flightSpec, IFlightLog flightLog, ref FlightSpecificationErrorResult errorResult)
        {
            // Any earlier warning list on the log is replaced by a new one. Only the offload
            // warnings added below then reach IsFlightReadyToUpload, which emails those two types.
            flightLog.WarningMessages = new List<IEWarning>();
            // Infants are removed from the booked count before it is compared with PaxAuto. For
            // example, TotalPax 12 with 2 infants gives 10; a calculated PaxAuto of 8 adds the
            // warning "Booked= 10 Actual= 8".
            var totalPax = autoFlight.TotalPax - autoFlight.Infant;
            if (totalPax > flightLog.PaxAuto)
            {
                flightLog.WarningMessages.Add(new SelnoTix.Domain.ASFlight.FlightLog.EFlightLogWarning(SelnoTix.Domain.ASFlight.FlightLog.EFlightLogWarningTypes.PaxAutoOffloaded, PAX_AUTO_OFFLOADED, String.Format("Booked= {0} Actual= {1}", totalPax, flightLog.PaxAuto)));
            }

            // Handle Load Auto Offloading
            if (null != autoFlight.AircraftLoad && flightSpec.SelectedLoadType.TypeId == 1)
            {
                // Only load type 1 is compared. The booked load and the calculated payload are
                // converted to the aircraft's weight unit and cast to int, so a booked 5000
                // against a payload of 4200 adds a cargo offload warning.
                int cbLoadType1InUserUnit = (int)autoFlight.AircraftLoad.Value.In(flightSpec.Aircraft.Type.WeightUnit, -1);
                int actCbLoadType1InUserUnit = (int)flightLog.CalculatedPayload.In(flightSpec.Aircraft.Type.WeightUnit);
                if (cbLoadType1InUserUnit > actCbLoadType1InUserUnit)
                {
                    flightLog.WarningMessages.Add(new SelnoTix.Domain.ASFlight.FlightLog.EFlightLogWarning(SelnoTix.Domain.ASFlight.FlightLog.EFlightLogWarningTypes.LoadAutoOffloaded, LOAD_AUTO_OFFLOADED, String.Format("Booked= {0}{2} Actual= {1}{2}", cbLoadType1InUserUnit, actCbLoadType1InUserUnit, flightSpec.Aircraft.Type.WeightUnit.Abrevation)));
                }
            }

            // This ATC remarks fill receives the calculated log. The earlier fill in
            // PrepareToCalculateFlight ran with the specification alone.
            m_FlightDataCompleterEngine.GetAndFillData(FillerDataTypes.ATCRemarksFiller, flightSpec, flightLog);

            // Mainlog processing runs last and returns the same log instance it was given, so the
            // caller's reassignment keeps the same object.
            flightLog = ProcessMainlogData(flightSpec, flightLog, ref errorResult);
            return flightLog;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="autoFlight"></param>
        /// <param name="flights"></param>
        /// <param name="numberOfFlight"></param>
        /// <param name="numberOfFlights"></param>
        /// <param name="nonValidRoutes"></param>
        /// <param name="errorResult"></param>
        /// <returns></returns>
        private EFlightSpecification PrepareToCalculateFlight(IEScheduledFlightAuto autoFlight, CScheduledFlightAutoCollection flights, int numberOfFlight, int numberOfFlights,
                out AutoDispatchNonValidRoutes nonValidRoutes, ref FlightSpecificationErrorResult errorResult)
        {
            // The out parameter is set to null first, so an early return after a loader error
            // still leaves it assigned.
            nonValidRoutes = null;
            // Opret loader som kan hente flyveplansdata
            MFlightScheduleLoader flightSpecLoader = new MFlightScheduleLoader(m_User);

            RaiseProgressEvent(autoFlight.MagicString, string.Format("Loading data - Flight {0} of {1}", numberOfFlight, numberOfFlights));

            // The loader turns the scheduled flight into a specification and reports its failures
            // through errorResult. On failure a null specification is returned as is.
            EFlightSpecification flightSpec = flightSpecLoader.ToFlightSpec(autoFlight, ref errorResult, null);
            if (errorResult.ErrorOccurred)
                return null;

            // From here on, each step first writes its own code and text into errorResult. If the
            // step throws, the loop's catch reports that code. A code left by a step that
            // succeeded stays until the next step overwrites it.
            errorResult.ErrorCode = FlightSpecificationErrorCode.Error250;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorContinueToPrepareToCalculate;
            string reason = "";
            // Don't continue to calculation
            if (!ShouldContinuePrepareToCalculateFlight(flightSpec, out reason))
            {
                // This throw carries Error250, so ReportCalculationError sends a general-error
                // email whose subject contains the filter reason.
                throw new Exception(reason);
            }

            // Set default calc/upload type
            flightSpec.CalcUploadType = SelnoTix.Domain.ASFlight.FlightCalculation.PPSCalcUploadType.AUTO;

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error251;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorFMSProviders;
            // Validate if FMS Provider can be used
            bool isValid = FMSProviderHandler.ValidateFMSProviderSettings(flightSpec, UserSettings);
            // If FMS Provider Settings are invalid
            if (!isValid)
            {
                // Unlike the filter check, an invalid FMS provider is reported through errorResult
                // rather than thrown. The loop then sends the invalid-FMS-provider email for
                // Error251.
                errorResult.ErrorOccurred = true;
                return null;
            }

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error2500;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingApplicationVersion;
            flightSpec.ApplicationVersion = m_AppVersion;
            errorResult.ErrorCode = FlightSpecificationErrorCode.Error2600;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingDispatcher;
            flightSpec.Dispatcher = m_Dispatcher;
            errorResult.ErrorCode = FlightSpecificationErrorCode.Error2700;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingTakeOffWeightInATCRemarks;
            if (ConfigurationHelper.GetConfiguration(m_User).Features.ShouldIncludeTOWInAtcFplBool)
                flightSpec.InsertTOW_PLACEHOLDERInATCRemarks = true;
            // The offload permissions are copied from the planning settings onto the
            // specification. IsFlightReadyToUpload later reads AllowPaxOffLoad to decide whether
            // to run the overload check.
            flightSpec.AllowPaxOffLoad = ScheduledFlightPlanningSettings.AllowPaxOffloadBool;
            flightSpec.AllowCargoOffLoad = ScheduledFlightPlanningSettings.AllowCargoOffloadBool;

            m_FlightDataCompleterEngine.SetUserSettingsData(flightSpec, null);
            // User-setting data and pre-fill are applied before the next-leg, flight-level, MEL
            // and route steps below. PostFillData is called only after route finding and the
            // precalculation.
            m_FlightDataCompleterEngine.PreFillData(flightSpec, null);

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error2800;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorBuildingNextLegSpecification;
            NextLegFlightListHandler.BuildNextLegSpecification(m_User, flightSpec);

            // Handle fuel policy NextLegUnknown
            if (
                flightSpec.NextLegSpecification != null
                && flightSpec.NextLegSpecification.NextLegData.Count > 0
                && flightSpec.FuelPolicy != null
                && flightSpec.FuelPolicy.NextLegFuelPolicy != NextLegFuelPolicySettings.TakeoffMissionPlusNextLeg
                && flightSpec.NextLegSpecification.NextLegDestMinReqFuel == ASMass.Create<Pound>(0)
                && flightSpec.NextLegSpecification.NextLegDestActFuel == ASMass.Create<Pound>(0))
            {
                // This applies only when next-leg data exists, both its minimum required and
                // actual destination fuel equal zero pounds, the next-leg policy is not
                // TakeoffMissionPlusNextLeg, and the policy type is NextLeg.
                // NextLegUnknownNoTankering then decides between a fixed value policy of 0 lb and
                // switching the type to NextLegUnknown.
                if (flightSpec.FuelPolicy.PolicyType.Equals(FuelLoadPolicyType.NextLeg))
                {
                    if (ScheduledFlightPlanningSettings.NextLegUnknownNoTankeringBool)
                    {
                        // A new policy object replaces the existing one here, while the else
                        // branch changes the type on the existing policy in place.
                        flightSpec.FuelPolicy = new SelnoTix.Domain.ASFlight.Entity.EValueFuelPolicy(FuelLoadPolicyType.Value, ASMass.Create<Pound>(0));
                    }
                    else
                    {
                        flightSpec.FuelPolicy.PolicyType = FuelLoadPolicyType.NextLegUnknown;
                    }
                }
            }

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error2900;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingFlightLevelLimit;
            if (null != flightSpec.DepartureAirport && null != flightSpec.DestinationAirport)
            {
                // Flight levels are recalculated only for legs whose two airports are known, and
                // are stored with source Fpl. For example, with ALT1 set but no destination
                // airport, neither the main nor the alternate level is touched.
                int newFL = Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.CalculateFlightLevel(flightSpec, flightSpec.DepartureAirport, flightSpec.DestinationAirport, flightSpec.Flightlevel);
                flightSpec.SetFlightLevel(newFL, Domain.ASInterfaces.Enums.EFlightLevelSource.Fpl);
            }
            if (null != flightSpec.DestinationAirport && null != flightSpec.ALT1)
            {
                int newFL = Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.CalculateFlightLevel(flightSpec, flightSpec.DestinationAirport, flightSpec.ALT1, flightSpec.FlightlevelAlt1);
                flightSpec.SetFlightLevelAlt1(newFL, Domain.ASInterfaces.Enums.EFlightLevelSource.Fpl);
            }
            if (null != flightSpec.DestinationAirport && null != flightSpec.ALT2)
            {
                IAirport fromAirport = flightSpec.DestinationAirport;
                // With UseNONJARCalculation the ALT2 leg is measured from ALT1 instead of the
                // destination. FindRouteForFlight searches the ALT2 route the same way when ALT1
                // is set.
                if (flightSpec.UseNONJARCalculation)
                    fromAirport = flightSpec.ALT1;
                int newFL = Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.CalculateFlightLevel(flightSpec, fromAirport, flightSpec.ALT2, flightSpec.FlightlevelAlt2);
                flightSpec.SetFlightLevelAlt2(newFL, Domain.ASInterfaces.Enums.EFlightLevelSource.Fpl);
            }

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error2950;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingMELRestrictions;

            if (flightSpec.MelSpecification != null)
            {
                if (flightSpec.MelSpecification.PaxLimit != null)
                {
                    var paxInFlightSpec = flightSpec.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax();
                    var paxFromMel = flightSpec.MelSpecification.PaxLimit.Value.Value;
                    // When the pax loaded exceed the MEL limit, a Simple load sets the adults to
                    // the limit. Otherwise passengers are removed by type: children, then infants,
                    // then males. For example, 20 pax with limit 15 and 3 children, 1 infant and
                    // 10 males: 5 to remove, children drop to 0 (2 left), the infant to 0 (1
                    // left), males to 9.
                    if (paxInFlightSpec > paxFromMel)
                    {
                        var state = flightSpec.AircraftState;
                        if (state != null && state.Structure != null && state.Structure.PaxCompartmentList != null)
                        {
                            if (state.Structure.PaxCompartmentList.PaxCompartmentLoadType ==
                                PaxLoadType.Simple)
                            {
                                state.Structure.PaxCompartmentList.SetPax(paxFromMel, PaxTypes.Adult, true);
                            }
                            else
                            {
                                var decreasePax = paxInFlightSpec - paxFromMel;
                                decreasePax = DecreasePax(state, PaxTypes.Child, decreasePax);
                                if (decreasePax > 0)
                                {
                                    decreasePax = DecreasePax(state, PaxTypes.Infant, decreasePax);
                                    if (decreasePax > 0) decreasePax = DecreasePax(state, PaxTypes.Male, decreasePax);
                                }
                            }
                            // PaxLimitAdjusted is set whenever a reduction was applied. Together
                            // with MaxFlightLevelAdjusted it decides whether the route filler runs
                            // again below.
                            flightSpec.MelSpecification.PaxLimitAdjusted = true;
                        }
                    }
                }

                if (flightSpec.MelSpecification.MaxFlightLevelAdjusted.HasValue && flightSpec.MelSpecification.MaxFlightLevelAdjusted.Value ||
                    flightSpec.MelSpecification.PaxLimitAdjusted.HasValue && flightSpec.MelSpecification.PaxLimitAdjusted.Value)
                {
                    // Route filling is repeated only when the MEL changed the pax count or capped
                    // the flight level; in all other cases it is not run again here.
                    m_FlightDataCompleterEngine.GetAndFillData(FillerDataTypes.FlightRouteFiller, flightSpec);
                }
            }

            IEAircraft aircraft = flightSpec.Aircraft;
            if (null != aircraft)
            {
                errorResult.ErrorCode = FlightSpecificationErrorCode.Error3000;
                errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingApproachFuel;
                // Approach and minimum alternate fuel are copied from the aircraft only when an
                // aircraft is set. Otherwise the specification keeps whatever values the loader
                // gave it.
                flightSpec.DestinationApproachFuel = aircraft.DestApproachFuel;
                flightSpec.AlternateApproachFuel = aircraft.AlternateApproachFuel;

                errorResult.ErrorCode = FlightSpecificationErrorCode.Error3050;
                errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingAlternateFuel;
                flightSpec.MininimumAlternateFuel = aircraft.MinAlternateFuel;

                errorResult.ErrorCode = FlightSpecificationErrorCode.Error3100;
                errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingFlightLevelOptimization;
                var aircraftType = aircraft.Type as EAircraftType;
                if (null != aircraftType)
                {
                    // Extra cruise profiles feed flight-level optimisation. With profiles [A, B,
                    // C], B becomes the alternative and C the second alternative; with one profile
                    // neither is set. LoweredWeight is fixed at one tonne whenever the type is an
                    // EAircraftType.
                    if (aircraftType.CruiseProfileList.Count() > 1)
                        flightSpec.FlightLevelOptimizationSpecification.AlternativeProfile = aircraftType.CruiseProfileList.Skip(1).First();
                    if (aircraftType.CruiseProfileList.Count() > 2)
                        flightSpec.FlightLevelOptimizationSpecification.SecondAlternativeProfile = aircraftType.CruiseProfileList.Skip(2).First();
                    flightSpec.FlightLevelOptimizationSpecification.LoweredWeight = ASMass.Create<Tonne>(1);
                }
            }

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3200;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingATCRemarks;
            // This remarks fill runs without a flight log. PrepareToUploadFlight runs it again
            // once the calculated log exists.
            m_FlightDataCompleterEngine.GetAndFillData(FillerDataTypes.ATCRemarksFiller, flightSpec);

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3300;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingRoute;
            RaiseProgressEvent(flightSpec.MagicStringWithTime, String.Format("Finding route"));
            // FindRouteForFlight sets ErrorOccurred itself in some cases. For example, it sets
            // Error3405 when a local flight gets no cheapest route, which leads to the "No route"
            // email.
            nonValidRoutes = FindRouteForFlight(flightSpec, ref errorResult);
            if (errorResult.ErrorOccurred)
                return null;

            // Check if Flight Is Ready For Calculation
            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3800;
            // When the route check fails it has already emailed, so the throw below carries
            // Error3800, for which ReportCalculationError sends nothing more.
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorFiguringOutIfUploadIsPossible;

            reason = "";
            // Don't continue to upload
            if (!IsFlightRouteDefined(flightSpec, nonValidRoutes, out reason))
            {
                throw new Exception(reason);
            }

            // Rejected destination candidates are still mailed when the flight goes on with
            // another route or a direct one. The failed candidates are then visible even though
            // the flight is not skipped.
            if (null != nonValidRoutes && null != nonValidRoutes.DestinationRouteValidationResults)
                SendNoValidDestinationRouteEmail(NOTCHEAPESTVALIDROUTE, flightSpec, nonValidRoutes.DestinationRouteValidationResults);

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3320;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorPrecalculateFlight;
            if (null != flightSpec.FlightRoute)
            {
                // A Mini_Route precalculation runs only when a destination route exists, to obtain
                // AFTN addresses. They are kept only when the user specified none;
                // GetAFTNAddresses later prefers a non-empty user list.
                var precalculatedFlightLog = (EFlightLog)this.PerformCalculation(autoFlight, flightSpec, EFlightCalculationType.Mini_Route, ref errorResult);
                if (errorResult.ErrorOccurred)
                    return null;
                if (null == flightSpec.UserSpecifiedAFTNAdresses)
                    flightSpec.UserSpecifiedAFTNAdresses = precalculatedFlightLog.AFTNAddresses;
            }

            // Post-fill runs after the routes and AFTN addresses are set, and before ERA and
            // standard alternate routes.
            m_FlightDataCompleterEngine.PostFillData(flightSpec);

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3900;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingERAData;
            // The ERA handler is built from the specification as it stands after routing.
            // IsFlightReadyToUpload creates a fresh handler to test ERA validity after the full
            // calculation.
            ERAHandler handler = new ERAHandler(flightSpec);
            m_FlightDataCompleterEngine.GetAndFillData(FillerDataTypes.ERAHandler, flightSpec, null, handler);

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error4000;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingStandardAlternateATCRoutes;
            // The three helpers below return normally or throw. Each is preceded by its own code,
            // so a throw is reported against the right step.
            SetStandardAlternateATCRoute(flightSpec, ref errorResult);
            if (errorResult.ErrorOccurred)
                return null;

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error4100;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingLocalTimeForAirports;
            SetLocalTimeForAirports(flightSpec, ref errorResult);
            if (errorResult.ErrorOccurred)
                return null;

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error4200;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorSettingUploadReason;
            SetUploadReason(autoFlight, flightSpec, ref errorResult);
            if (errorResult.ErrorOccurred)
                return null;

            // Flight rules are refreshed last, after all routes have been set on the
            // specification.
            flightSpec.UpdateFlightRules();

            return flightSpec;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="uploadReason"></param>
        /// <returns></returns>
        private bool ShouldContinuePrepareToCalculateFlight(EFlightSpecification flightSpec, out string uploadReason)
        {
            uploadReason = "";

            // With OnlyAutoUploads a flight goes on only if at least one auto-upload entry matches
            // it. With NoUploads any matching no-upload entry stops it. Any other filter type lets
            // every flight through with an empty reason.
            if (ScheduledFlightPlanningSettings.AutoUploadFilterType == TypeOfUploadFilterSettings.OnlyAutoUploads)
            {
                var flightAutoUploadList = m_FlightAutoUploadManager.GetFlightAutoUploads(flightSpec);

                if (!flightAutoUploadList.Any())
                {
                    uploadReason = AUTOUPLOAD;
                    return false;
                }
            }
            else if (ScheduledFlightPlanningSettings.AutoUploadFilterType == TypeOfUploadFilterSettings.NoUploads)
            {
                var flightNoUploadList = m_FlightNoUploadManager.GetFlightNoUploads(flightSpec);

                if (flightNoUploadList.Any())
                {
                    uploadReason = NOUPLOAD;
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="AircraftState"></param>
        /// <param name="paxType"></param>
        /// <param name="decreasePax"></param>
        /// <returns></returns>
        private static int DecreasePax(SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEAircraftState AircraftState, PaxTypes paxType, int decreasePax)
        {
            // Removes up to decreasePax passengers of one type and returns how many still have to
            // be removed. With 3 children and 5 to remove, children become 0 and 2 is returned.
            // With 8 children, they become 3 and 0 is returned. The third SetPax argument is false
            // here, unlike the Simple-load call.
            var paxPaxCount = AircraftState.Structure.PaxCompartmentList.TotalNumberOf(paxType);
            if (paxPaxCount > decreasePax)
            {
                AircraftState.Structure.PaxCompartmentList.SetPax(paxPaxCount - decreasePax, paxType, false);
                decreasePax = 0;
            }
            else
            {
                AircraftState.Structure.PaxCompartmentList.SetPax(0, paxType, false);
                decreasePax -= paxPaxCount;
            }
            return decreasePax;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="autoFlight"></param>
        /// <param name="flightSpec"></param>
        /// <param name="iFlightCalculationType"></param>
        /// <param name="errorResult"></param>
        /// <returns></returns>
        private IFlightLog PerformCalculation(IEScheduledFlightAuto autoFlight, EFlightSpecification flightSpec, EFlightCalculationType iFlightCalculationType, ref FlightSpecificationErrorResult errorResult)
        {
            try
            {
                // Calculation-error exceptions are logged and rethrown unchanged, so the loop's
                // handler can email them as calculation errors. Data-access and all other
                // exceptions are logged critically and replaced by a plain Exception with a fixed
                // message. The original exception is kept only in the log.
                RaiseProgressEvent(flightSpec.MagicStringWithTime, String.Format("Calculating flight"));
                return CalculateFlight(flightSpec, iFlightCalculationType, ref errorResult);
            }
            catch (ASFlightErrorCalculationException ae)
            {
                ASLogManager.Instance.GetLogger(typeof(CAutoDispatchController)).CriticalError("PerformCalculation", ae);
                throw;
            }
            catch (SelnoTix.Domain.ASMediator.Exceptions.ASDataAccessException ae)
            {
                string errorMessage = "An error occured while trying to access data. Please check if user data has been succesfully located at correct data paths.";
                m_log.CriticalError(errorMessage, ae);
                throw new Exception(errorMessage);
            }
            catch (System.Exception ex)
            {
                string errormessage = String.Format("An error occured during flight recalculation for PPS account: {0}, FLT id: {1} \n \r Recalculation will be aborted", m_User.CurrentAccount.ICAO_ID, flightSpec.FLTNumber);
                m_log.CriticalError(errormessage, ex);
                throw new Exception(errormessage);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="autoFlight"></param>
        /// <param name="flightSpec"></param>
        /// <param name="flightLog"></param>
        /// <param name="singleEngineOpsPdfPath"></param>
        /// <param name="uploadTo"></param>
        /// <returns></returns>
        private IFlightLog UploadFlight(IEScheduledFlightAuto autoFlight, EFlightSpecification flightSpec, IFlightLog flightLog, string singleEngineOpsPdfPath, ReadyForUploadState uploadTo)
        {
            string message = null;
            try
            {
                // AMEXSY filing runs first, and only for ReadyForCBAndAMEXSY. If it returns a
                // message, an email is sent and the throw skips the CB upload, so a failed filing
                // never leads to a CB upload in the same pass.
                if (uploadTo == ReadyForUploadState.ReadyForCBAndAMEXSY)
                {
                    flightSpec.AutoManual = "AUTO";
                    RaiseProgressEvent(flightSpec.MagicStringWithTime, AMEXSYFILING);
                    message = UploadFlightToAMEXSY((EFlightLog)flightLog);
                    if (!String.IsNullOrEmpty(message))
                    {
                        string upLoadingTypeSubject = NOTUPLOADTOAMEXSY;
                        string magicString = string.IsNullOrEmpty(autoFlight.MagicString) ? "???" : autoFlight.MagicString;
                        string std = autoFlight.Std.ToString(DATETIMEFORMAT);
                        EmailManager.SendEmail(ASEmailTypes.EMailAMEXSYUploadError, String.Format("Skip flight - {0} - {1}", upLoadingTypeSubject, magicString), String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}\n{3}", magicString, std, upLoadingTypeSubject, message));
                        throw new Domain.ASFlight.ASFlightException(message, SeverityLevel.Error);
                    }
                }

                // AutoManual is set again here because the CB upload runs for both upload states,
                // not only after filing.
                flightSpec.AutoManual = "AUTO";
                RaiseProgressEvent(flightSpec.MagicStringWithTime, CBFILING);
                message = UploadFlightToCrewBriefing(flightLog, flightSpec, singleEngineOpsPdfPath);
                if (!String.IsNullOrEmpty(message))
                {
                    // If flight not changed to 1, this will be the reason, all other fails will be automanual and not effect filing
                    string upLoadingTypeSubject = NOTUPLOADTOCB;
                    string magicString = string.IsNullOrEmpty(autoFlight.MagicString) ? "???" : autoFlight.MagicString;
                    string std = autoFlight.Std.ToString(DATETIMEFORMAT);
                    string notUploadSubject = FLIGHTSTATUSNOTAUTO;
                    // The upload message is searched in upper case for the changed-to-manual error
                    // code. When it is found, the email shows FLIGHTSTATUSNOTAUTO; otherwise it
                    // shows the upload message itself.
                    if (!message.ToUpper().Contains("ERRORCODE: CHANGEDTOMAMUALERROR"))
                        notUploadSubject = message;
                    EmailManager.SendEmail(ASEmailTypes.EMailCBUploadError, String.Format("Skip flight - {0} - {1}", upLoadingTypeSubject, magicString), String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}\n{3}", magicString, std, upLoadingTypeSubject, notUploadSubject));

                    throw new Domain.ASFlight.ASFlightException(message, SeverityLevel.Error);
                }

                return flightLog;
            }
            catch (SelnoTix.Domain.ASFlight.ASFlightException)
            {
                // Upload failures thrown above are rethrown so the loop skips the flight.
                // Data-access and other exceptions are only logged here and null is returned
                // without an email, so the loop moves on as if the upload had finished.
                throw;
            }
            catch (SelnoTix.Domain.ASMediator.Exceptions.ASDataAccessException ae)
            {
                string errorMessage = "An error occured while trying to access data. Please check if user data has been succesfully located at correct data paths.";
                m_log.CriticalError(errorMessage, ae);
                return null;
            }
            catch (System.Exception ex)
            {
                string errormessage = String.Format("An error occured during flight recalculation for PPS account: {0}, FLT id: {1} \n \r Recalculation will be aborted", m_User.CurrentAccount.ICAO_ID, flightSpec.FLTNumber);
                m_log.CriticalError(errormessage, ex);
                return null;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="nonValidRoutes"></param>
        /// <param name="reason"></param>
        /// <returns></returns>
        private bool IsFlightRouteDefined(EFlightSpecification flightSpec, AutoDispatchNonValidRoutes nonValidRoutes, out string reason)
        {
            reason = "";

            // Don't continue if flight route not found
            if (!ScheduledFlightPlanningSettings.AllowDCTRoutesBool && null == flightSpec.FlightRoute)
            {
                if (nonValidRoutes != null && nonValidRoutes.DestinationRouteValidationResults != null && nonValidRoutes.DestinationRouteValidationResults.Count() > 0)
                {
                    reason = NOTCHEAPESTVALIDROUTE;
                    string subject = String.Format("Skip flight - {0} - {1}", reason, flightSpec.MagicString);
                    SendNoValidDestinationRouteEmail(subject, flightSpec, nonValidRoutes.DestinationRouteValidationResults);
                }
                else
                {
                    reason = NOROUTE;
                    EmailManager.SendEmail(ASEmailTypes.EMailRouteNotFound, String.Format("Skip flight - {0} - {1}", reason, flightSpec.MagicString), String.Format("Flight <{0}> DOF/STD: {1} - {2}", flightSpec.MagicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), reason));
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="subject"></param>
        /// <param name="flightSpec"></param>
        /// <param name="nonValidDestinationRouteResults"></param>
        private void SendNoValidDestinationRouteEmail(string subject, EFlightSpecification flightSpec, List<Domain.ASFlight.Entity.FlightValidation.RouteValidationResult> nonValidDestinationRouteResults)
        {
            if (nonValidDestinationRouteResults != null && nonValidDestinationRouteResults.Count() > 0)
            {
                // The body starts with the flight, the departure time and the allowed upload type.
                // Then each rejected route adds a NAV block when its NAV IsValid is false or null,
                // and an NM block when IsNMValid is false; a route failing both adds two blocks.
                TypeOfRouteUploadSettings authorization = ScheduledFlightPlanningSettings.AllowRouteUploadTypeType;
                StringBuilder message = new StringBuilder();
                message.AppendFormat("Flight <{0}> \r\n", flightSpec.MagicString);
                message.AppendFormat("DOF/STD: {0}\r\n", flightSpec.DepartureTime.ToString(DATETIMEFORMAT));
                message.AppendFormat("Allow upload with: {0}\r\n\r\n", authorization.ToString());
                message.AppendLine("*******************************************************");

                foreach (var item in nonValidDestinationRouteResults)
                {
                    var route = item.Route as EFlightRoute;
                    // The NM block prints the ATC route computed here, while the NAV block prints
                    // the route stored in its own validation result.
                    var atcRoute = MNMFlightValidationManager.Instance().GetATCRoute(flightSpec, route, route.UseSpecifiedATCRoutingForFiling);
                    if (item.NAVValidationResult != null && !(item.NAVValidationResult.IsValid.HasValue ? item.NAVValidationResult.IsValid.Value : false))
                    {
                        message.AppendFormat("FlightLevel: {0}\r\n", item.FlightLevel);
                        message.AppendFormat("ATC Route: <{0}> -> {1}!\r\n", item.NAVValidationResult.AtcRoute, NONAVVALIDROUTE);
                        message.AppendFormat("{0}\r\n\r\n", item.NAVValidationResult.ValidationError);
                    }
                    if (item.NMValidationResult != null && !(item.NMValidationResult.IsNMValid))
                    {
                        message.AppendFormat("FlightLevel: {0}\r\n", item.FlightLevel);
                        message.AppendFormat("ATC Route: <{0}> -> {1}!\r\n", atcRoute, NONMVALIDROUTE);
                        message.AppendFormat("{0}\r\n\r\n", item.NMValidationResult.NMValidationError);
                    }
                }

                var body = message.ToString();

                // Because the header lines are always appended, the body is never empty. The mail
                // is therefore sent whenever the list has entries.
                if (!String.IsNullOrEmpty(body))
                {
                    EmailManager.SendEmail(ASEmailTypes.EMailRouteNotValid, subject, body);
                }
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flight"></param>
        /// <param name="flightSpec"></param>
        /// <param name="flightLog"></param>
        /// <param name="notUploadReason"></param>
        /// <returns></returns>
        private bool IsFlightReadyToUpload(IEScheduledFlightAuto flight, EFlightSpecification flightSpec, EFlightLog flightLog, out string notUploadReason)
        {
            // Blocking checks run in a fixed order and stop at the first failure. That failure
            // sends one "Skip flight" email and sets notUploadReason. The later checks are
            // warnings that email but still let the method return true, so only the first blocking
            // problem is reported per pass.
            bool isFlightReadyToUpload = false;

            notUploadReason = "";

            string magicString = string.IsNullOrEmpty(flight.MagicString) ? "???" : flight.MagicString;

            // Rule Y requires the text VFR somewhere in the ATC route, and rule Z requires IFR.
            // Both are plain case-sensitive substring searches on the calculated route.
            if ((flightLog.Route.FlightRules.ShortName.Equals("Y")) && (!flightLog.Route.ATCRoute.Contains("VFR")))
            {
                string notValiedSubject = string.Format("{0} ({1})", NOTVALIDROUTE, YROUTEMISSING);
                string subject = String.Format("{0} - {1}", FLIGHTRULEY, YROUTEMISSING);
                string route = String.Format("Route: <{0}>", flightLog.Route.ATCRoute);
                string message = String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}\n{3}\n\n{4}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), subject, route, UPLOADPOSSIBLE);
                EmailManager.SendEmail(ASEmailTypes.EMailRouteNotValid, String.Format("Skip flight - {0} - {1}", notValiedSubject, magicString), message);
                notUploadReason = String.Format("{0} - {1}", notValiedSubject, UPLOADPOSSIBLE);
                return isFlightReadyToUpload;
            }

            if ((flightLog.Route.FlightRules.ShortName.Equals("Z")) && (!flightLog.Route.ATCRoute.Contains("IFR")))
            {
                string notValiedSubject = string.Format("{0} ({1})", NOTVALIDROUTE, ZROUTEMISSING);
                string subject = String.Format("{0} - {1}", FLIGHTRULEZ, ZROUTEMISSING);
                string route = String.Format("Route: <{0}>", flightLog.Route.ATCRoute);
                string message = String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}\n{3}\n\n{4}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), subject, route, UPLOADPOSSIBLE);
                EmailManager.SendEmail(ASEmailTypes.EMailRouteNotValid, String.Format("Skip flight - {0} - {1}", notValiedSubject, magicString), message);
                notUploadReason = String.Format("{0} - {1}", notValiedSubject, UPLOADPOSSIBLE);
                return isFlightReadyToUpload;
            }

            // Item 18 is checked three ways: overall validity, then "REG/" present in its
            // upper-cased text, then per-entry validation results. A null Item 18 passes the first
            // check and fails the second.
            if (null != flightSpec.ATCItem18 && !flightSpec.ATCItem18.IsValid)
            {
                string some18fieldsAreIIvalidSubject = flightSpec.ATCItem18.GetValidationError();
                string subject = SOMEATCITEM18FIELDSAREIIVALID;
                string notPossible = UPLOADPOSSIBLE;
                string message = String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}\n\n{4}\n\n{3}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), subject, notPossible, some18fieldsAreIIvalidSubject);
                EmailManager.SendEmail(ASEmailTypes.EMailATCItem18Invalid, String.Format("Skip flight - {0} - {1}", subject, magicString), message);
                notUploadReason = String.Format("{0} - {1}", subject, notPossible);
                return isFlightReadyToUpload;
            }

            if (null == flightSpec.ATCItem18 || !flightSpec.ATCItem18.ToString().ToUpper().Contains("REG/"))
            {
                string error = MISSINGREG;
                string notPossible = UPLOADTOAMEXSYNOTPOSSIBLE;
                string message = String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}\n{3}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), error, notPossible);
                EmailManager.SendEmail(ASEmailTypes.EMailATCItem18Invalid, String.Format("Skip flight - {0} - {1}", error, magicString), message);
                notUploadReason = String.Format("{0} - {1}", error, notPossible);
                return isFlightReadyToUpload;
            }

            var invalidAtcItem18Entries = flightSpec.ATCItem18.GetFieldListCopy().Where(x => x.ValidationResult == EATCItem18EntryValidationResult.Invalid).ToList();
            if (invalidAtcItem18Entries.Any())
            {
                string subject = SelnoTix.Domain.ASFlight.Entity.FlightATCItem18.ATCItem18ResourceTexts.SomeATCItem18FieldsAreInvalid;
                IEnumerable<string> errorItems = invalidAtcItem18Entries.Select(x => x.KeyName + ": " + x.ValidationMessage);
                string message = "Flight <" + magicString + "> DOF/STD: " + flightSpec.DepartureTime.ToString(DATETIMEFORMAT) + Environment.NewLine + Environment.NewLine + subject + Environment.NewLine + string.Join(Environment.NewLine, errorItems);
                EmailManager.SendEmail(ASEmailTypes.EMailATCItem18Invalid, "Skip flight - " + subject + " - " + magicString, message);
                // Here notUploadReason receives the whole email body, not only the list of invalid
                // entries.
                notUploadReason = subject + " - " + message;
                return isFlightReadyToUpload;
            }

            // A flight log without a crew member of pilot type is skipped with its own email type,
            // before any temperature, wind or mass check runs.
            var pilot = flightLog.GetCrewTypePilot();
            if (pilot == null)
            {
                string error = NOCREWOFTYPEPILOT;
                string message = String.Format("Flight <{0}> DOF/STD: {1}\n\n{2}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), error);
                EmailManager.SendEmail(ASEmailTypes.EMailNoCrewOfTypeP, String.Format("Skip flight - {0} - {1}", error, magicString), message);
                notUploadReason = error;
                return isFlightReadyToUpload;
            }

            // A LimitOAT of 0 turns the check off. Otherwise the first waypoint whose temperature
            // parses as a short and is at or below the limit fails the flight. With limit -40, a
            // waypoint reading "-45" stops the scan at once; "-30" or unparsable text is passed
            // over.
            if (flightLog.Aircraft.Type.LimitOAT != 0)
            {
                bool limitOatExceeded = false;
                short oatLimit = flightLog.Aircraft.Type.LimitOAT;
                short oatLog = 0;
                foreach (var item in flightLog.Route.RouteWaypoints)
                {
                    try
                    {
                        if (short.TryParse(item.Temperature, out oatLog))
                        {
                            if (oatLimit >= oatLog)
                            {
                                limitOatExceeded = true;
                                break;
                            }
                        }
                    }
                    catch (Exception)
                    {
                    }
                }

                if (limitOatExceeded)
                {
                    string error = String.Format(LIMITOATEXCEEDED + " - {0} / {1}", oatLog, oatLimit);
                    EmailManager.SendEmail(ASEmailTypes.EMailOATLimited, String.Format("Skip flight - {0} - {1}", LIMITOATEXCEEDED, magicString), String.Format("Flight <{0}> DOF/STD: {1} - {2}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), error));
                    notUploadReason = error;
                    return isFlightReadyToUpload;
                }
            }

            DateTime windDataAvailability = SelnoTix.Foundation.WX_NOTAM_Fetcher.WX_NOTAM_Fetcher.GetWindDataAvailability();
            ASTime flightDestinationTime = flightLog.FlightDestinationTime;
            // Estimated arrival is the departure time plus the calculated destination time. For
            // example, departure 10:00 with a trip time of 3:30 gives 13:30, which is past wind
            // data ending at 12:00. AcceptNoWind then decides between a warning and a skip.
            DateTime estimatedTimeArrival = flightSpec.DepartureTime.Add(flightDestinationTime.TimeSpan);
            if (estimatedTimeArrival > windDataAvailability)
            {
                string notUploadReasonText = NOWIND;
                string message = string.Format("Flight <{0}>\r\n   - DOF/STD: {1}\r\n   - Estimated time of arrival: {2}\r\n\r\n{3} --> {4}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), estimatedTimeArrival.ToString(DATETIMEFORMAT), notUploadReasonText, windDataAvailability.ToString(DATETIMEFORMAT));
                if (ScheduledFlightPlanningSettings.AcceptNoWindBool)
                {
                    EmailManager.SendEmail(ASEmailTypes.EMailNoWindData, String.Format("Warning - {0} - {1}", notUploadReasonText, magicString), message);
                }
                else
                {
                    EmailManager.SendEmail(ASEmailTypes.EMailNoWindData, String.Format("Skip flight - {0} - {1}", notUploadReasonText, magicString), message);
                    notUploadReason = notUploadReasonText;
                    return isFlightReadyToUpload;
                }
            }

            // Both distance checks compare against great-circle distances. The waypoint check is
            // given IsReclearenceFlight, and a failure in either skips the flight with its own
            // email type.
            if (!flightLog.IsFlightLogDestinationRouteDistanceValid(flightSpec))
            {
                string notUploadReasonText = NOTVALIDROUTEDISTANCE;
                EmailManager.SendEmail(ASEmailTypes.EMailInvalidRouteDistance, String.Format("Skip flight - {0} - {1}", notUploadReasonText, magicString), String.Format("Flight <{0}> DOF/STD: {1} - {2}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), notUploadReasonText));
                notUploadReason = notUploadReasonText;
                return isFlightReadyToUpload;
            }

            if (!flightLog.IsFlightLogDestinationWaypointDistancesValid(flightSpec.IsReclearenceFlight))
            {
                string notUploadReasonText = NOTVALIDWAYPOINTSDISTANCE;
                EmailManager.SendEmail(ASEmailTypes.EMailInvalidWaypointSectionDistance, String.Format("Skip flight - {0} - {1}", notUploadReasonText, magicString), String.Format("Flight <{0}> DOF/STD: {1} - {2}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), notUploadReasonText));
                notUploadReason = notUploadReasonText;
                return isFlightReadyToUpload;
            }

            // The overload check runs only when pax offload is allowed, pax are loaded
            // DividedAndDistributed and at least one passenger is on board, since that split
            // cannot be offloaded automatically. Zero fuel, ramp, take-off or landing mass above
            // its maximum then skips the flight.
            if (flightSpec.AllowPaxOffLoad)
            {
                if (
                    flightSpec.AircraftState.Structure.PaxCompartmentList.PaxCompartmentLoadType.Equals(PaxLoadType.DividedAndDistributed) &&
                    flightSpec.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax() > 0 &&
                    FlightExceedingMassLimits(flightSpec, flightLog)
                )
                {
                    string error = String.Format("Flight {0}", OVERLOADED);
                    string message = String.Format("Flight <{0}> DOF/STD: {1}\n\r{2}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), NOT_PAX_AUTO_OFFLOADING);
                    EmailManager.SendEmail(ASEmailTypes.EMailOverloaded, String.Format("Skip flight - {0} - {1}", error, magicString), message);
                    notUploadReason = error;
                    return isFlightReadyToUpload;
                }
            }

            // Negative extra fuel means the flight is underfuelled. The sign test is done in
            // pounds, while the email shows the value in the aircraft's weight unit.
            // AllowUnderfuel turns the skip into a warning.
            if (
                   flightLog.TripPackage != null
                && flightLog.TripPackage.FuelPackage != null
                && flightLog.TripPackage.FuelPackage.ExtraFuel.In<Pound>() < 0
                )
            {
                var notUploadReasonText = string.Format("Flight {0}", UNDERFUELED);

                var unit = flightLog.Aircraft.Type.WeightUnit;
                var extrafuel = flightLog.TripPackage.FuelPackage.ExtraFuel.In(unit, -1);
                var message = string.Format("Flight <{0}> DOF/STD: {1}\n\rExtra fuel: {2} {3}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), extrafuel, unit.Abrevation);
                if (ScheduledFlightPlanningSettings.AllowUnderfuelBool)
                {
                    EmailManager.SendEmail(ASEmailTypes.EMailUnderfueled, string.Format("Warning - {0} - {1}", notUploadReasonText, magicString), message);
                }
                else
                {
                    EmailManager.SendEmail(ASEmailTypes.EMailUnderfueled, String.Format("Skip flight - {0} - {1}", notUploadReasonText, magicString), message);
                    notUploadReason = notUploadReasonText;
                    return false;
                }
            }

            ASMass zeroFuelMass = null;
            string mainLogUT = flightLog.MainLogContent.MainLog.UT;
            string mainLogUnder = flightLog.MainLogContent.MainLog.UNDER;
            // When both UT and UNDER are present, UNDER is read as pounds and a negative value
            // means overloaded. For example, "-350" in a kilogram aircraft gives about -158 after
            // conversion and the int cast, and 158 kg is reported. A non-numeric UNDER skips this
            // check.
            if (!String.IsNullOrEmpty(mainLogUT) && !String.IsNullOrEmpty(mainLogUnder))
            {
                if (ParseToASMassValue(mainLogUnder, out zeroFuelMass))
                {
                    var unit = flightLog.Aircraft.Type.WeightUnit;
                    var under = (int)zeroFuelMass.In(unit);

                    if (under < 0)
                    {
                        string error = String.Format("Flight {0}", OVERLOADED);
                        string message = String.Format("Flight <{0}> DOF/STD: {1}\n\rOverloaded: {2} {3} <{4}>", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), -under, unit.Abrevation, mainLogUT);
                        EmailManager.SendEmail(ASEmailTypes.EMailOverloaded, String.Format("Skip flight - {0} - {1}", error, magicString), message);
                        notUploadReason = error;
                        return false;
                    }
                }
            }

            // Any MEL limitation sends an email. It blocks the upload only when MaxFlightLevel is
            // set and, after the routes are refilled, a destination, ALTN1, ALTN2 or take-off
            // alternate route level is flagged invalid. For example, invalid destination and ALTN2
            // levels give "destination, ALTN2", and that message replaces the list of limitations.
            if (null != flightSpec.MelSpecification && null != flightSpec.MelSpecification.MelLimitations &&
                flightSpec.MelSpecification.MelLimitations.Any())
            {
                var restrictionA = MELRESTRICTION;
                var melLimitationList = flightSpec.MelSpecification.MelLimitations.Select(x => string.Format("{0}: {1}", x.Remarks, string.IsNullOrEmpty(x.Limitation) ? "None" : x.Limitation)).ToList();
                var restrictionB = "";
                bool flightLevelRestrictionFound = false;
                if (melLimitationList.Any())
                {
                    foreach (string item in melLimitationList)
                    {
                        restrictionB = String.Format("{0}  {1}", restrictionB, restrictionB.Length > 0 ? String.Format("\n  {0}", item) : item);
                    }

                    if (null != flightSpec.MelSpecification.MaxFlightLevel)
                    {
                        // The route filler runs again before the Valid flags are read, so they
                        // reflect the MEL flight-level cap on the current routes.
                        m_FlightDataCompleterEngine.GetAndFillData(FillerDataTypes.FlightRouteFiller, flightSpec);
                        string restrictionList = "";
                        if (null != flightSpec.MelSpecification.MaxDestRouteFlightLevel && !flightSpec.MelSpecification.MaxDestRouteFlightLevel.Valid)
                            restrictionList = "destination";
                        if (null != flightSpec.MelSpecification.MaxAlt1RouteFlightLevel && !flightSpec.MelSpecification.MaxAlt1RouteFlightLevel.Valid)
                            restrictionList = string.IsNullOrEmpty(restrictionList) ? "ALTN1" : string.Format("{0}, ALTN1", restrictionList);
                        if (null != flightSpec.MelSpecification.MaxAlt2RouteFlightLevel && !flightSpec.MelSpecification.MaxAlt2RouteFlightLevel.Valid)
                            restrictionList = string.IsNullOrEmpty(restrictionList) ? "ALTN2" : string.Format("{0}, ALTN2", restrictionList);
                        if (null != flightSpec.MelSpecification.MaxDAltRouteFlightLevel && !flightSpec.MelSpecification.MaxDAltRouteFlightLevel.Valid)
                            restrictionList = string.IsNullOrEmpty(restrictionList) ? "T/O ALTN" : string.Format("{0}, T/O ALTN", restrictionList);
                        if (!string.IsNullOrEmpty(restrictionList))
                        {
                            restrictionB = string.Format(MELROUTERESTRICTION, restrictionList);
                            flightLevelRestrictionFound = true;
                        }
                    }
                }

                var restriction = String.Format("Flight <{0}> DOF/STD: {1}\r\n{2}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), restrictionB);
                if (flightLevelRestrictionFound)
                {
                    EmailManager.SendEmail(ASEmailTypes.EMailMELRestriction, String.Format("Skip flight - {0} - {1}", restrictionA, magicString), restriction);
                    notUploadReason = restrictionA;
                    return false;
                }
                else
                    EmailManager.SendEmail(ASEmailTypes.EMailMELRestriction, String.Format("{0} - {1}", restrictionA, magicString), restriction);
            }

            // A flight with no passengers only gets a warning email; it is still ready for upload.
            if (flight.TotalPax == 0)
            {
                string warning = string.Format("Flight with {0}", NOPAX);
                EmailManager.SendEmail(ASEmailTypes.EMailNoPax, string.Format("{0} - {1}", warning, magicString), string.Format("Flight <{0}> DOF/STD: {1}\r\n", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT)));
            }

            // Handle Warnings
            foreach (var warning in flightLog.WarningMessages)
            {
                // Only the two offload warning types added in PrepareToUploadFlight are emailed
                // here. Entries of any other type, or entries that are not EFlightLogWarning, are
                // ignored.
                var eit = warning as SelnoTix.Domain.ASFlight.FlightLog.EFlightLogWarning;

                if (eit != null && eit.IsWarning(SelnoTix.Domain.ASFlight.FlightLog.EFlightLogWarningTypes.LoadAutoOffloaded)) EmailManager.SendEmail(ASEmailTypes.EMailAutoOffload, string.Format("Flight with {0} - {1}", eit.Header, magicString), string.Format("Flight <{0}> DOF/STD: {1}\r\n  {2}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), eit.Message));
                if (eit != null && eit.IsWarning(SelnoTix.Domain.ASFlight.FlightLog.EFlightLogWarningTypes.PaxAutoOffloaded)) EmailManager.SendEmail(ASEmailTypes.EMailAutoOffload, string.Format("Flight with {0} - {1}", eit.Header, magicString), string.Format("Flight <{0}> DOF/STD: {1}\r\n  {2}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), eit.Message));
            }

            // Add MTOW Exceeded From ZeroFuelMass Exceeded
            if (flightSpec.SelectedLoadType.TypeId == 3)
            {
                // For load type 3 the booked load is compared with the selected zero fuel mass. A
                // booking above a positive selected ZFM sends a notice with the booked, actual and
                // maximum values, but does not stop the upload.
                if (flightSpec.SelectedZeroFuelMass > ASMass.Create<Pound>(0))
                {
                    if (null != flight.AircraftLoad && flight.AircraftLoad.Value > flightSpec.SelectedZeroFuelMass)
                    {
                        string error = String.Format("Flight {0}", ZFM_AUTO_OFFLOADED);
                        var unitAbrevation = flightSpec.Aircraft.Type.WeightUnit.Abrevation;
                        var cb = flight.AircraftLoad.Value.In(flightSpec.Aircraft.Type.WeightUnit, -1).ToString();
                        var actual = flightSpec.SelectedZeroFuelMass.In(flightSpec.Aircraft.Type.WeightUnit, -1).ToString();
                        var actualLimit = flightSpec.AircraftState.Aircraft.Type.MaxZeroFuelMass.In(flightSpec.Aircraft.Type.WeightUnit, -1).ToString();
                        string message = String.Format("Flight <{0}> DOF/STD: {1}\r\n  Booked: {2} {3}  Limit: {5}{3}  Actual: {4}{3}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), cb, unitAbrevation, actual, actualLimit);
                        EmailManager.SendEmail(ASEmailTypes.EMailAutoOffload, string.Format("{0} - {1}", error, magicString), message);
                    }
                }
            }

            // Notify that no alt airport set
            if (null == flightSpec.ALT1)
            {
                // Missing alternates and direct alternate routes only send warnings. The
                // direct-route checks read ALT1Route and ALT2Route only when the matching
                // alternate is set.
                string warning = string.Format("Flight with {0}", NOALT1);
                EmailManager.SendEmail(ASEmailTypes.EMailAlternate1NotSet, string.Format("{0} - {1}", warning, magicString), string.Format("Flight <{0}> DOF/STD: {1}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT)));
            }
            // Notify about direct alt1 route
            if (null != flightSpec.ALT1 && flightSpec.ALT1Route.IsDirectRoute)
            {
                string warning = string.Format("Flight with {0}", ALT1ROUTEDIRECT);
                EmailManager.SendEmail(ASEmailTypes.EMailAlternate1DirectRoute, string.Format("{0} - {1}", warning, magicString), string.Format("Flight <{0}> DOF/STD: {1}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT)));
            }
            // Notify that no alt airport set
            if (null == flightSpec.ALT2)
            {
                string warning = string.Format("Flight with {0}", NOALT2);
                EmailManager.SendEmail(ASEmailTypes.EMailAlternate2NotSet, string.Format("{0} - {1}", warning, magicString), string.Format("Flight <{0}> DOF/STD: {1}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT)));
            }
            // Notify about direct alt2 route
            if (null != flightSpec.ALT2 && flightSpec.ALT2Route.IsDirectRoute)
            {
                string warning = string.Format("Flight with {0}", ALT2ROUTEDIRECT);
                EmailManager.SendEmail(ASEmailTypes.EMailAlternate2DirectRoute, string.Format("{0} - {1}", warning, magicString), string.Format("Flight <{0}> DOF/STD: {1}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT)));
            }
            ERAHandler eraHandler = new ERAHandler(flightSpec);

            // Calculates if ERA is valid
            if (ASConfiguration.EApplication.UserInstance(m_User).EnRouteAlternateManager.IsEnRouteAlternateValid(flightSpec, eraHandler) > 0)
            {
                string warning = string.Format("Flight with {0}", NOERA);
                EmailManager.SendEmail(ASEmailTypes.EMailEnrouteAlternativeNotValid, string.Format("{0} - {1}", warning, magicString), string.Format("Flight <{0}> DOF/STD: {1}\r\n\r\nSetting\r\n  UseEnrouteAlternate: {2}\r\n  Aircraft 4.2 code (ERA): {3}", magicString, flightSpec.DepartureTime.ToString(DATETIMEFORMAT), UserSettings.UseEnRouteAlternate, flightSpec.Aircraft.UseEnRouteAlternate));
            }

            // Reaching this point means no blocking check failed, even if warning emails went out.
            return true;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="autoFlight"></param>
        /// <param name="flightSpec"></param>
        /// <param name="iFlightLog"></param>
        /// <param name="notUploadReason"></param>
        /// <returns></returns>
        private ReadyForUploadState ShouldUploadAfterCalculation(IEScheduledFlightAuto autoFlight, EFlightSpecification flightSpec, IFlightLog iFlightLog, out string notUploadReason)
        {
            // The state starts as DoNot and changes only when the log is an EFlightLog and every
            // readiness check passes. AMEXSY filing counts as enabled unless this aircraft's
            // filing type is exactly "NONE".
            ReadyForUploadState uploadState = ReadyForUploadState.DoNot;

            notUploadReason = "";

            var flightLog = iFlightLog as EFlightLog;
            if (null != flightLog)
            {
                if (IsFlightReadyToUpload(autoFlight, flightSpec, flightLog, out notUploadReason))
                {
                    bool filingToAmexsyEnabled = !m_amexsyUploadController.GetAmexsyFilingType(m_User, flightLog.Aircraft).Equals("NONE");
                    string upLoadingTypeSubject = string.Empty;
                    string amexsyUploadReason = string.Empty;
                    uploadState = ShouldUploadFlight(autoFlight, flightLog, filingToAmexsyEnabled, out upLoadingTypeSubject, out amexsyUploadReason);
                    if (uploadState.Equals(ReadyForUploadState.DoNot))
                    {
                        // A DoNot from ShouldUploadFlight is reported as "Not uploading to
                        // CrewBriefing" followed by its reason, or by "??" when the reason is
                        // null.
                        notUploadReason = String.Format("{0} - {1}", NOTUPLOADTOCB, upLoadingTypeSubject ?? "??");
                    }
                    else
                    {
                        m_log.InfoFormat("Flight: {0} - {1} - {2}", autoFlight.MagicString, CBFILING, upLoadingTypeSubject);
                    }
                    // The AMEXSY reason explains why filing was left out, for example the
                    // early-filing time or NOTFILEFLIGHT. It is only logged and never changes
                    // uploadState.
                    if (!string.IsNullOrEmpty(amexsyUploadReason))
                    {
                        if (uploadState == ReadyForUploadState.ReadyForCB)
                            m_log.InfoFormat("Flight: {0} - {1}", autoFlight.MagicString, amexsyUploadReason);
                        if (uploadState == ReadyForUploadState.ReadyForCBAndAMEXSY)
                            m_log.WarningFormat("Flight: {0} - {1}", autoFlight.MagicString, amexsyUploadReason);
                    }
                }
            }
            else
            {
                notUploadReason = NOVALIDFLIGHTLOG;
            }

            return uploadState;
        }


        /// <summary>
        /// 
        /// </summary>
        /// <param name="filingToAmexsyEnabled"></param>
        /// <returns></returns>
        private ReadyForUploadState GetReadyForUploadState(bool filingToAmexsyEnabled)
        {
            // Every reason that returns through this helper files with AMEXSY as well whenever
            // filing is enabled, and goes to CB only when it is not.
            if (filingToAmexsyEnabled)
                return ReadyForUploadState.ReadyForCBAndAMEXSY;
            else
                return ReadyForUploadState.ReadyForCB;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="autoFlight"></param>
        /// <param name="iFlightLog"></param>
        /// <param name="iFilingToAmexsyEnabled"></param>
        /// <param name="uploadReason"></param>
        /// <param name="amexsyUploadReason"></param>
        /// <returns></returns>
        private ReadyForUploadState ShouldUploadFlight(IEScheduledFlightAuto autoFlight, IFlightLog iFlightLog, bool iFilingToAmexsyEnabled, out string uploadReason, out string amexsyUploadReason)
        {
            // Returns the first reason that applies, in a fixed priority order. First upload,
            // recalculation with no threshold, aircraft, filing status, flight level, route,
            // alternates, EET and crew changes go to both targets when filing is enabled. Pax,
            // load type, cargo, zero fuel mass and thresholded recalculation go to CB only. With
            // no change, DoNot is returned.
            uploadReason = string.Empty;
            amexsyUploadReason = string.Empty;

            var flightLog = iFlightLog as SelnoTix.Domain.ASFlight.FlightLog.EFlightLog;
            // The specification is read back from the log's Parrent rather than passed in. Its
            // departure time, alternates, aircraft unit and selected zero fuel mass drive the
            // comparisons below.
            var parentFlightSpec = flightLog.Parrent as SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification;

            // When was the last filing for this flight?
            var nowUtc = DateTime.UtcNow;
            var prohibitedFilingTimeSpan = ScheduledFlightPlanningSettings.ATCFilingHoursPriorSTDTimeSpan;
            var stdMinusTimeSpan = parentFlightSpec.DepartureTime - prohibitedFilingTimeSpan;

            // Filing earlier than STD minus ATCFilingHoursPriorSTD sends the flight to CB only.
            // For example, STD 14:00 with a 3-hour span allows filing from 11:00; a span of 0
            // minutes turns the rule off.
            if (iFilingToAmexsyEnabled && nowUtc < stdMinusTimeSpan && prohibitedFilingTimeSpan.TotalMinutes != 0)
            {
                amexsyUploadReason = String.Format("{0} - {1} {2}", NOTUPLOADTOAMEXSY, EARLYTOATCFILE, stdMinusTimeSpan.ToString(DATETIMEFORMAT));
                return ReadyForUploadState.ReadyForCB;
            }

            // Disabled filing records a reason but does not return, so the change checks below
            // still decide whether CB gets an update.
            if (!iFilingToAmexsyEnabled)
            {
                amexsyUploadReason = AMEXSYFILINGDISABLED;
            }

            // A flight marked NotFileFlight always goes to CB only, before any change check, with
            // NOTFILEFLIGHT as the AMEXSY reason.
            if (flightLog.NotFileFlight)
            {
                amexsyUploadReason = NOTFILEFLIGHT;
                return ReadyForUploadState.ReadyForCB;
            }

            if (!autoFlight.UploadedToCBBefore)
            {
                uploadReason = FIRSTCALCULATIONOFFLIGHT;
                return GetReadyForUploadState(iFilingToAmexsyEnabled);
            }
            else if (autoFlight.ReadyForRecalculation && FilingEETThreshold == 0)
            {
                uploadReason = RECALCULATIONOFFLIGHT;
                return GetReadyForUploadState(iFilingToAmexsyEnabled);
            }
            else if (autoFlight.HasAircraftChanged())
            {
                uploadReason = AIRCRAFTCHANGED;
                return GetReadyForUploadState(iFilingToAmexsyEnabled);
            }

            if (iFilingToAmexsyEnabled)
            {
                // An empty or "UNDEFINED" filing status means no filing is on record, so the
                // flight is filed again.
                var filingStatusIsUndefined = string.IsNullOrEmpty(autoFlight.FilingStatus) || (!string.IsNullOrEmpty(autoFlight.FilingStatus) && autoFlight.FilingStatus.Equals("UNDEFINED"));
                if (filingStatusIsUndefined)
                {
                    uploadReason = FLIGHTNOTFILED;
                    return GetReadyForUploadState(iFilingToAmexsyEnabled);
                }
            }

            if (iFilingToAmexsyEnabled)
            {
                // The recorded filing level is text, so it is compared with the calculated ATC
                // level converted by ToString.
                if (autoFlight.FilingFlightLevel != flightLog.ATCFlightLevel.Level.ToString())
                {
                    uploadReason = FLIGHTLEVELCHANGED;
                    return GetReadyForUploadState(iFilingToAmexsyEnabled);
                }
            }
            if (iFilingToAmexsyEnabled)
            {
                if (autoFlight.FilingRouteKey != flightLog.RouteKey)
                {
                    uploadReason = ROUTECHANGED;
                    return GetReadyForUploadState(iFilingToAmexsyEnabled);
                }
            }

            bool alternatesAirportsChanged = true;

            // The flag starts true and is replaced by the ALT2 comparison only when ALT1 is
            // unchanged. It ends up true when either alternate differs from what was filed.
            if (!IsAlternatesAirportChanged(autoFlight.FilingAlt1, parentFlightSpec.ALT1?.Identifier))
            {
                alternatesAirportsChanged = IsAlternatesAirportChanged(autoFlight.FilingAlt2, parentFlightSpec.ALT2?.Identifier);
            }

            if (iFilingToAmexsyEnabled & alternatesAirportsChanged)
            {
                uploadReason = ALTERNATESCHANGED;
                return GetReadyForUploadState(iFilingToAmexsyEnabled);
            }

            // The EET change is the absolute difference in whole minutes between the CB
            // destination minutes and the calculated destination time. CbDestMin 125 against 2:10
            // gives 5, which exceeds the default threshold of 1.
            var totalEET_minutes = Math.Abs(autoFlight.CbDestMin - (int)flightLog.TripPackage.TimePackage.DestinationTime.AsTimeSpan().TotalMinutes);
            if (iFilingToAmexsyEnabled && totalEET_minutes > FilingEETThreshold)
            {
                uploadReason = String.Format("Total EET has changed more than allowed threshold ({0} minutes)", totalEET_minutes);
                return GetReadyForUploadState(iFilingToAmexsyEnabled);
            }

            if (autoFlight.HasCrewChanged())
            {
                uploadReason = CREWCHANGED;
                return GetReadyForUploadState(iFilingToAmexsyEnabled);
            }

            // A pax change within PaxDifference does not trigger an update. A larger change
            // updates CB only, without filing again.
            if (autoFlight.HasPaxChanged(flightLog.PaxAuto, ScheduledFlightPlanningSettings.PaxDifferenceInt))
            {
                uploadReason = PAXCHANGED;
                return ReadyForUploadState.ReadyForCB;
            }

            if (autoFlight.HasAircraftLoadTypeChanged)
            {
                // The load type text shows the CB value first and the current one second, matching
                // LOADTYPECHANGED's "from {0} to {1}".
                uploadReason = string.Format(LOADTYPECHANGED, autoFlight.CbAircraftLoad.Type.ToString(), autoFlight.AircraftLoad.Type.ToString());
                return ReadyForUploadState.ReadyForCB;
            }

            // Cargo difference more than allowed
            if (
                autoFlight.IsAircraftLoadOfType(ELoadTypes.CargoLoadType1) &&
                autoFlight.IsCbAircraftLoadOfType(ELoadTypes.CargoLoadType1)
                )
            {
                // Cargo is compared only when both the current and the CB load are CargoLoadType1.
                // With CargoDifference 100, 4200 against 4350 triggers an update; 4200 against
                // 4300 does not, because the test is strictly greater.
                int cargoRealw = (int)flightLog.CalculatedPayload.In(parentFlightSpec.Aircraft.Type.WeightUnit);
                int cargoCB = (int)autoFlight.CbAircraftLoad.Value.In(parentFlightSpec.Aircraft.Type.WeightUnit);
                if ((System.Math.Abs(cargoRealw - cargoCB) > ScheduledFlightPlanningSettings.CargoDifferenceInt))
                {
                    var weightUnitString = parentFlightSpec.Aircraft.Type.WeightUnit.Abrevation;
                    uploadReason = string.Format("Cargo has changed more than {2} (Current: {0} {3} - New: {1} {3})", cargoCB, cargoRealw, ScheduledFlightPlanningSettings.CargoDifferenceInt, weightUnitString);
                    return ReadyForUploadState.ReadyForCB;
                }
            }

            // Zero fuel mass difference more than allowed
            if (
                autoFlight.IsAircraftLoadOfType(ELoadTypes.ZeroFuelMass) &&
                autoFlight.IsCbAircraftLoadOfType(ELoadTypes.ZeroFuelMass)
                )
            {
                // The zero fuel mass check uses the specification's selected zero fuel mass
                // against the CB value, with the same strict threshold logic as cargo, and updates
                // CB only.
                int zeroFuelMassMassRealw = (int)parentFlightSpec.SelectedZeroFuelMass.In(parentFlightSpec.Aircraft.Type.WeightUnit);
                int zeroFuelMassCB = (int)autoFlight.CbAircraftLoad.Value.In(parentFlightSpec.Aircraft.Type.WeightUnit);
                if ((System.Math.Abs(zeroFuelMassMassRealw - zeroFuelMassCB) > ScheduledFlightPlanningSettings.ZeroFuelMassDifferenceInt))
                {
                    var weightUnitString = parentFlightSpec.Aircraft.Type.WeightUnit.Abrevation;
                    uploadReason = string.Format("Zero Fuel Mass has changed more than {2} (Current: {0} {3} - New: {1} {3})", zeroFuelMassCB, zeroFuelMassMassRealw, ScheduledFlightPlanningSettings.ZeroFuelMassDifferenceInt, weightUnitString);
                    return ReadyForUploadState.ReadyForCB;
                }
            }

            // With a positive EET threshold, a pending recalculation only refreshes CB. Re-filing
            // was left to the EET comparison above.
            if (autoFlight.ReadyForRecalculation && FilingEETThreshold > 0)
            {
                uploadReason = RECALCULATIONOFFLIGHT;
                return ReadyForUploadState.ReadyForCB;
            }

            // Any changes detected will trigger a CB update
            if (autoFlight.ReadyForCalculation)
            {
                // ReadyForCalculation is the last trigger: any other pending change uploads to
                // both targets when filing is enabled.
                uploadReason = CALCULATIONOFFLIGHT;
                return GetReadyForUploadState(iFilingToAmexsyEnabled);
            }

            uploadReason = string.Format("{0} - {1}", NOTUPLOADTOAMEXSY, NOFLIGHTCHANGED);

            return ReadyForUploadState.DoNot;
        }


        /// <summary>
        /// 
        /// </summary>
        /// <param name="prevAirportIdentifier"></param>
        /// <param name="nextAirportIdentifier"></param>
        /// <returns></returns>
        private bool IsAlternatesAirportChanged(string prevAirportIdentifier, string nextAirportIdentifier)
        {
            // Null and empty count as the same "no alternate". Null against "" is unchanged,
            // "ABCD" against null is changed, and "abcd" against "ABCD" is changed, because Equals
            // compares ordinally and case-sensitively.
            if ((string.IsNullOrEmpty(prevAirportIdentifier) && !string.IsNullOrEmpty(nextAirportIdentifier)) ||
                (!string.IsNullOrEmpty(prevAirportIdentifier) && string.IsNullOrEmpty(nextAirportIdentifier)) ||
                (!string.IsNullOrEmpty(prevAirportIdentifier) && !string.IsNullOrEmpty(nextAirportIdentifier) && !prevAirportIdentifier.Equals(nextAirportIdentifier)))
                return true;
            return false;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="iflight"></param>
        /// <param name="flightSpec"></param>
        /// <param name="errorResult"></param>
        private void SetUploadReason(IEScheduledFlightAuto iflight, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            Type type = typeof(SelnoTix.Domain.ASFlight.FlightCalculation.PPSCalcUploadType);
            // The reason starts as the numeric value of PPSCalcUploadType.AUTO, found by parsing
            // the enum name and casting to int. It then gets one suffix per detected change, in
            // this fixed order: T, A, C, F, A1, A2, C1, P.
            string uploadReason = ((int)System.Enum.Parse(type, PPSCalcUploadType.AUTO.ToString())).ToString();

            var flight = iflight as SelnoTix.Domain.ASUploadScheduleFlight.Entity.EScheduledFlightAuto;

            // T is added only when the flight reached CB before and its last CB upload is more
            // than an hour old. CbUploadTime 08:00 with the current time 09:30 gives a threshold
            // of 08:30, which is later, so T is added.
            DateTime timeToUploadLater = DateTime.UtcNow.AddHours(-1);

            if (flight.UploadedToCBBefore && timeToUploadLater > flight.CbUploadTime)
            {
                uploadReason = String.Format("{0}T", uploadReason);
            }
            // Each remaining suffix compares a current value with its CB counterpart. For example,
            // a changed aircraft together with a changed total pax appends "AP" after the numeric
            // prefix.
            if (flight.HasAircraftChanged())
            {
                uploadReason = String.Format("{0}A", uploadReason);
            }
            if (flight.Cmd != flight.CbCmd)
            {
                uploadReason = String.Format("{0}C", uploadReason);
            }
            if (flight.Cop != flight.CbCop)
            {
                uploadReason = String.Format("{0}F", uploadReason);
            }
            if (flight.Acm != flight.CbAcm)
            {
                uploadReason = String.Format("{0}A1", uploadReason);
            }
            if (flight.Acm2 != flight.CbAcm2)
            {
                uploadReason = String.Format("{0}A2", uploadReason);
            }
            if (flight.Ca1 != flight.CbCa1)
            {
                uploadReason = String.Format("{0}C1", uploadReason);
            }
            if (flight.TotalPax != flight.TotalCbPax)
            {
                uploadReason = String.Format("{0}P", uploadReason);
            }

            if (!string.IsNullOrEmpty(flight.FilingRouteKey))
            {
                // A recorded filing route key is stored on the current flight route as the old
                // key. It is skipped when no filing key is on record.
                flightSpec.FlightRoute.OldAmexsyRouteKey = flight.FilingRouteKey;
            }

            // The footer gets the placeholder token and UploadReason gets the computed code; both
            // are set on every call.
            flightSpec.FooterTextPart = "%PPS_UREASON%";
            flightSpec.UploadReason = uploadReason;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="errorResult"></param>
        /// <returns></returns>
        private AutoDispatchNonValidRoutes FindRouteForFlight(EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Returns the rejected route candidates per leg. All route work runs only when a route
            // manager and a company route repository exist; otherwise an empty result is returned
            // and the routes stay as loaded.
            AutoDispatchNonValidRoutes nonValidRoutes = new AutoDispatchNonValidRoutes();

            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3310;
            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorFindingNonValidRoutes;
            if (null != RouteManager && null != RouteManager.GetCompanyRouteRepository(m_User))
            {
                if (null != UserLicense && null != UserLicense.LicensedModules && UserLicense.LicensedModules.RunwayToRunway == true)
                {
                    // Preferred runways are chosen only with the RunwayToRunway module licensed,
                    // and before the SID/STAR availability and route search below.
                    RunwaySelectionManager.GetPreferredRunways(flightSpec, true);
                }

                SidStarAvailabilityHelper helper = new SidStarAvailabilityHelper();
                // SID/STAR availability is registered per airport: SIDs for departure, SIDs and
                // STARs for destination and ALT1, and STARs for the take-off alternate and ALT2.
                if (null != flightSpec.DepartureAirport)
                {
                    helper.AddSidAvailabilitiesForAirport(m_User, flightSpec.DepartureAirport, flightSpec);
                }
                if (null != flightSpec.DestinationAirport)
                {
                    helper.AddSidStarAvailabilitiesForAirport(m_User, flightSpec.DestinationAirport, flightSpec);
                }
                if (null != flightSpec.DALT)
                {
                    helper.AddStarAvailabilitiesForAirport(m_User, flightSpec.DALT, flightSpec);
                }
                if (null != flightSpec.ALT1)
                {
                    helper.AddSidStarAvailabilitiesForAirport(m_User, flightSpec.ALT1, flightSpec);
                }
                if (null != flightSpec.ALT2)
                {
                    helper.AddStarAvailabilitiesForAirport(m_User, flightSpec.ALT2, flightSpec);
                }

                // Flight-level optimisation is set to the user's IsOPTFL for the search and
                // restored in the finally block. The alternate branches may switch it off, and
                // without the restore the specification would keep that change.
                var flightLevelOptimizationInFlightSpec = flightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization;
                flightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization = UserSettings.IsOPTFL;
                try
                {
                    // Filing with the specified ATC routing is cleared first and copied from the
                    // destination route at the end. It follows the route finally chosen, or stays
                    // false when there is none.
                    flightSpec.UseSpecifiedATCRoutingForFiling = false;
                    if (null == flightSpec.FlightRoute)
                    {
                        var routeFrom = ScheduledFlightPlanningSettings.UseRouteFromTypeType;
                        var allowRouteUploadType = ScheduledFlightPlanningSettings.AllowRouteUploadTypeType;
                        string depId = null == flightSpec.DepartureRunway ? string.Empty : flightSpec.DepartureRunway.Identifier;
                        string destId = null == flightSpec.DestinationRunway ? string.Empty : flightSpec.DestinationRunway.Identifier;
                        IESIDSTARCalculationSpecification sidStarCalculationSpecification = flightSpec.GetSidStarCalculationSpecification(depId, destId);

                        // Find cheapest DestinationRoute
                        string fromRouteToDestination = string.IsNullOrEmpty(flightSpec.RouteToDestination) ? "Y" : flightSpec.RouteToDestination;

                        errorResult.ErrorCode = FlightSpecificationErrorCode.Error3400;
                        errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorFindingCheapestRouteToDestination;
                        var cheapestRouteResult = GetCheapestRoute(SpecificRouteType.CheapestRouteToDestination, routeFrom, false, flightSpec, fromRouteToDestination, flightSpec.DepartureAirport, flightSpec.DestinationAirport, sidStarCalculationSpecification, ref errorResult, allowRouteUploadType);
                        if (errorResult.ErrorOccurred)
                            return null;

                        if (flightSpec.IsLocalFlight && null == cheapestRouteResult.CheapestRoute)
                        {
                            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3405;
                            // A local flight with no cheapest route gets its text from
                            // ValidateLocalFlightMissingRoute. Error3405 then leads to the "No
                            // route" email in ReportCalculationError.
                            errorResult.ErrorString = flightSpec.ValidateLocalFlightMissingRoute();
                            errorResult.ErrorOccurred = true;
                            return null;
                        }

                        // Rejected candidates are kept even when a cheapest route is found, so
                        // PrepareToCalculateFlight can still mail them.
                        nonValidRoutes.DestinationRouteValidationResults = cheapestRouteResult.NonValidRouteValidationResults;
                        if (cheapestRouteResult.CheapestRoute != null)
                        {
                            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3410;
                            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorCalculatingFlightLevelForCheapestRouteToDestination;
                            flightSpec.FlightRoute = cheapestRouteResult.CheapestRoute;
                            // The main flight level is recalculated from the chosen route's level.
                            // LastOptimizedRouteTime records when the route was found, in UTC.
                            int destRouteFlightLevel = Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.CalculateFlightLevel(flightSpec, flightSpec.DepartureAirport, flightSpec.DestinationAirport, flightSpec.FlightRoute.FlightLevel);
                            flightSpec.SetFlightLevel(destRouteFlightLevel, Domain.ASInterfaces.Enums.EFlightLevelSource.Fpl);
                            flightSpec.LastOptimizedRouteTime = DateTime.UtcNow;
                        }
                    }
                    else if (!ScheduledFlightPlanningSettings.AllowRouteUploadType.Equals(RouteUploadTypeSettings.OnlyValidAtcRoutesAllowed))
                    {
                        // No need to get cheapest route, since route is already defined
                        var destRouteValidationResult = flightSpec.FlightRoute.ValidateRoute(flightSpec.FlightRoute.UseSpecifiedATCRoutingForFiling, flightSpec, flightSpec.DepartureAirport, flightSpec.DestinationAirport, ScheduledFlightPlanningSettings.AllowRouteUploadType.Equals(RouteUploadTypeSettings.OnlyValidAtcRoutesAllowed));
                        if (!destRouteValidationResult.IsValid)
                        {
                            var nonValidDestinationRouteResults = new List<Domain.ASFlight.Entity.FlightValidation.RouteValidationResult>();
                            nonValidDestinationRouteResults.Add(destRouteValidationResult);
                            nonValidRoutes.DestinationRouteValidationResults = nonValidDestinationRouteResults;
                            flightSpec.FlightRoute = null;
                        }
                    }

                    // The direct route is created only when no route is left and DCT routes are
                    // allowed. With DCT disallowed, the missing route is caught later by
                    // IsFlightRouteDefined.
                    if (null == flightSpec.FlightRoute && ScheduledFlightPlanningSettings.AllowDCTRoutesBool)
                        flightSpec.FlightRoute = flightSpec.DestinationFlightRouteController.CreateFlightRoute(flightSpec.FlightRules);

                    errorResult.ErrorCode = FlightSpecificationErrorCode.Error3420;
                    errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorUpdatingRunwaysForCheapestRouteToDestination;
                    if (null != flightSpec.FlightRoute)
                    {
                        flightSpec.FlightRoute.SpecificRuteType = SpecificRouteType.CheapestRouteToDestination;
                        // Runways are updated from the chosen route before it is logged, so the
                        // log shows the runways the route implies.
                        FlightRouteExtensionMethods.UpdateRunwaysFromFlightRoute(flightSpec, flightSpec.FlightRoute);

                        ShowRoute(SpecificRouteType.CheapestRouteToDestination, flightSpec, flightSpec.FlightRoute, ref errorResult);
                        if (errorResult.ErrorOccurred)
                            return null;
                    }

                    // Find Alternates route and flight level
                    if (null != flightSpec.ALT1)
                    {
                        var routeFrom = ScheduledFlightPlanningSettings.UseAlternateRouteFromTypeType;
                        string destId = null == flightSpec.DestinationRunway ? string.Empty : flightSpec.DestinationRunway.Identifier;
                        string alt1 = null == flightSpec.ALT1Runway ? string.Empty : flightSpec.ALT1Runway.Identifier;

                        // Optimisation is switched off for alternates unless
                        // EnableOptimumFLAlternates is set. The finally block restores the user
                        // value after all legs.
                        if (!ScheduledFlightPlanningSettings.EnableOptimumFLAlternatesBool)
                            flightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization = false;

                        IESIDSTARCalculationSpecification sidStarCalculationSpecification = flightSpec.GetSidStarCalculationSpecification(destId, alt1);
                        errorResult.ErrorCode = FlightSpecificationErrorCode.Error3500;
                        errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorFindingCheapestRouteToAlternate1;
                        var cheapestRouteResult = GetCheapestRoute(SpecificRouteType.CheapestAlternateRoute1, routeFrom, false, flightSpec, flightSpec.RouteToALT1, flightSpec.DestinationAirport, flightSpec.ALT1, sidStarCalculationSpecification, ref errorResult);
                        if (errorResult.ErrorOccurred)
                            return null;

                        nonValidRoutes.Alternate1RouteValidationResults = cheapestRouteResult.NonValidRouteValidationResults;
                        if (null != cheapestRouteResult.CheapestRoute)
                        {
                            flightSpec.ALT1Route = cheapestRouteResult.CheapestRoute;
                            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3510;
                            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorCalculatingFlightLevelForCheapestRouteToAlternate1;

                            // The alternate level is first calculated from the route level, then
                            // made legal for the aircraft between the two airports before it is
                            // stored with source Fpl.
                            int alternateRouteFlightLevel = Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.GetLegalFlightLevel(
                                                                Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.CalculateFlightLevel(
                                                                    flightSpec,
                                                                    flightSpec.DestinationAirport,
                                                                    flightSpec.ALT1,
                                                                    flightSpec.ALT1Route.FlightLevel),
                                                                flightSpec.Aircraft,
                                                                flightSpec.DestinationAirport,
                                                                flightSpec.ALT1);

                            flightSpec.SetFlightLevelAlt1(alternateRouteFlightLevel, Domain.ASInterfaces.Enums.EFlightLevelSource.Fpl);
                        }

                        // With no cheapest alternate route, a default route is created from the
                        // leg's flight rules, so ALT1Route is set whenever ALT1 is.
                        if (null == flightSpec.ALT1Route)
                        {
                            flightSpec.ALT1Route = flightSpec.ALT1FlightRouteController.CreateFlightRoute(SelnoTix.Domain.ASFlight.Entity.FlightSpecification.EFlightRule.GetFlightRules(SpecificRouteType.CheapestAlternateRoute1, flightSpec));
                        }

                        // The route's level, when positive, replaces the Fpl level just stored,
                        // and is recorded with source Route.
                        var flightLevelAlt1 = UpdateFlightlevelFromFlightRoute(flightSpec.ShouldFlightlevelAlt1ChangeDueToRouteChange, flightSpec.FlightlevelAlt1, flightSpec.ALT1Route);
                        flightSpec.SetFlightLevelAlt1(flightLevelAlt1, Domain.ASInterfaces.Enums.EFlightLevelSource.Route);
                        if (null != flightSpec.ALT1Route)
                        {
                            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3520;
                            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorUpdatingRunwaysForCheapestRouteToAlternate1;
                            flightSpec.ALT1Route.SpecificRuteType = SpecificRouteType.CheapestAlternateRoute1;
                            FlightRouteExtensionMethods.UpdateRunwaysFromFlightRoute(flightSpec, flightSpec.ALT1Route);
                            ShowRoute(SpecificRouteType.CheapestAlternateRoute1, flightSpec, flightSpec.ALT1Route, ref errorResult);
                            if (errorResult.ErrorOccurred)
                                return null;
                        }
                    }
                    // Find Alternates route and flight level
                    if (null != flightSpec.ALT2)
                    {
                        var routeFrom = ScheduledFlightPlanningSettings.UseAlternateRouteFromTypeType;
                        IAirport fromAirport = flightSpec.DestinationAirport;
                        string destId = null == flightSpec.DestinationRunway ? string.Empty : flightSpec.DestinationRunway.Identifier;
                        // The ALT2 leg starts at ALT1, with ALT1's runway, only when NONJAR
                        // calculation is on and ALT1 exists; otherwise it starts at the
                        // destination.
                        if (flightSpec.UseNONJARCalculation && null != flightSpec.ALT1)
                        {
                            fromAirport = flightSpec.ALT1;
                            destId = null == flightSpec.ALT1Runway ? string.Empty : flightSpec.ALT1Runway.Identifier;
                        }
                        string alt2 = null == flightSpec.ALT2Runway ? string.Empty : flightSpec.ALT2Runway.Identifier;

                        if (!ScheduledFlightPlanningSettings.EnableOptimumFLAlternatesBool)
                            flightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization = false;

                        IESIDSTARCalculationSpecification sidStarCalculationSpecification = flightSpec.GetSidStarCalculationSpecification(destId, alt2);
                        errorResult.ErrorCode = FlightSpecificationErrorCode.Error3600;
                        errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorFindingCheapestRouteToAlternate2;
                        var cheapestRouteResult = GetCheapestRoute(SpecificRouteType.CheapestAlternateRoute2, routeFrom, false, flightSpec, flightSpec.RouteToALT2, fromAirport, flightSpec.ALT2, sidStarCalculationSpecification, ref errorResult);
                        if (errorResult.ErrorOccurred)
                            return null;

                        nonValidRoutes.Alternate2RouteValidationResults = cheapestRouteResult.NonValidRouteValidationResults;
                        if (null != cheapestRouteResult.CheapestRoute)
                        {
                            flightSpec.ALT2Route = cheapestRouteResult.CheapestRoute;
                            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3610;
                            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorCalculatingFlightLevelForCheapestRouteToAlternate2;
                            int alternateRouteFlightLevel = Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.GetLegalFlightLevel(
                                                                Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.CalculateFlightLevel(
                                                                    flightSpec,
                                                                    fromAirport,
                                                                    flightSpec.ALT2,
                                                                    flightSpec.ALT2Route.FlightLevel),
                                                                flightSpec.Aircraft,
                                                                fromAirport,
                                                                flightSpec.ALT2);

                            flightSpec.SetFlightLevelAlt2(alternateRouteFlightLevel, Domain.ASInterfaces.Enums.EFlightLevelSource.Fpl);
                        }

                        if (null == flightSpec.ALT2Route)
                        {
                            flightSpec.ALT2Route = flightSpec.ALT2FlightRouteController.CreateFlightRoute(SelnoTix.Domain.ASFlight.Entity.FlightSpecification.EFlightRule.GetFlightRules(SpecificRouteType.CheapestAlternateRoute2, flightSpec));
                        }

                        var flightLevelAlt2 = UpdateFlightlevelFromFlightRoute(flightSpec.ShouldFlightlevelAlt2ChangeDueToRouteChange, flightSpec.FlightlevelAlt2, flightSpec.ALT2Route);
                        flightSpec.SetFlightLevelAlt2(flightLevelAlt2, Domain.ASInterfaces.Enums.EFlightLevelSource.Route);

                        if (null != flightSpec.ALT2Route)
                        {
                            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3620;
                            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorUpdatingRunwaysForCheapestRouteToAlternate2;
                            flightSpec.ALT2Route.SpecificRuteType = SpecificRouteType.CheapestAlternateRoute2;
                            FlightRouteExtensionMethods.UpdateRunwaysFromFlightRoute(flightSpec, flightSpec.ALT2Route);
                            ShowRoute(SpecificRouteType.CheapestAlternateRoute2, flightSpec, flightSpec.ALT2Route, ref errorResult);
                            if (errorResult.ErrorOccurred)
                                return null;
                        }
                    }

                    // FIND TAKE-OFF ALTERNATE & FLIGHT-LEVEL
                    if (null != flightSpec.DALT)
                    {
                        string depId = null == flightSpec.DepartureRunway ? string.Empty : flightSpec.DepartureRunway.Identifier;
                        string daltId = null == flightSpec.DALTRunway ? string.Empty : flightSpec.DALTRunway.Identifier;

                        if (!ScheduledFlightPlanningSettings.EnableOptimumFLAlternatesBool)
                            flightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization = false;

                        IESIDSTARCalculationSpecification sidStarCalculationSpecification = flightSpec.GetSidStarCalculationSpecification(depId, daltId);
                        errorResult.ErrorCode = FlightSpecificationErrorCode.Error3700;
                        errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorFindingCheapestRouteToTakeOffAlternate;
                        // The take-off alternate always uses the Fpl source and route text "Y" and
                        // keeps no rejected candidates. Its level is calculated from
                        // FlightlevelDAlt, not from the route's level.
                        var cheapestRouteResult = GetCheapestRoute(SpecificRouteType.TakeoffAlternateRoute, TypeOfUseRouteFromSettings.Fpl, false, flightSpec, "Y", flightSpec.DepartureAirport, flightSpec.DALT, sidStarCalculationSpecification, ref errorResult);

                        if (null != cheapestRouteResult.CheapestRoute)
                        {
                            flightSpec.DALTRoute = cheapestRouteResult.CheapestRoute;
                            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3710;
                            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorCalculatingFlightLevelForCheapestRouteToTakeOffAlternate;
                            int taOffAlternateRouteFlightLevel = Domain.ASFlight.FlightSpecification.MFlightLevelCalculator.CalculateFlightLevel(
                                                                    flightSpec,
                                                                    flightSpec.DepartureAirport,
                                                                    flightSpec.DALT,
                                                                    flightSpec.FlightlevelDAlt);
                            flightSpec.SetFlightLevelDAlt(taOffAlternateRouteFlightLevel, Domain.ASInterfaces.Enums.EFlightLevelSource.Fpl);
                        }

                        if (null == flightSpec.DALTRoute)
                        {
                            flightSpec.DALTRoute = flightSpec.DALTFlightRouteController.CreateFlightRoute(SelnoTix.Domain.ASFlight.Entity.FlightSpecification.EFlightRule.GetFlightRules(SpecificRouteType.TakeoffAlternateRoute, flightSpec));
                        }

                        var flightLevelDAlt = UpdateFlightlevelFromFlightRoute(flightSpec.ShouldFlightlevelDAltChangeDueToRouteChange, flightSpec.FlightlevelDAlt, flightSpec.DALTRoute);
                        flightSpec.SetFlightLevelDAlt(flightLevelDAlt, Domain.ASInterfaces.Enums.EFlightLevelSource.Route);

                        if (null != flightSpec.DALTRoute)
                        {
                            errorResult.ErrorCode = FlightSpecificationErrorCode.Error3720;
                            errorResult.ErrorString = FlightSpecificationErrorTexts.ErrorUpdatingRunwaysForCheapestRouteToTakeOffAlternate;
                            flightSpec.DALTRoute.SpecificRuteType = SpecificRouteType.TakeoffAlternateRoute;
                            FlightRouteExtensionMethods.UpdateRunwaysFromFlightRoute(flightSpec, flightSpec.DALTRoute);
                            ShowRoute(SpecificRouteType.TakeoffAlternateRoute, flightSpec, flightSpec.DALTRoute, ref errorResult);
                            if (errorResult.ErrorOccurred)
                                return null;
                        }
                    }

                    if (null != flightSpec.FlightRoute)
                    {
                        // The filing flag is copied only from the destination route; alternate
                        // routes do not affect it.
                        flightSpec.UseSpecifiedATCRoutingForFiling = flightSpec.FlightRoute.UseSpecifiedATCRoutingForFiling;
                    }
                }
                finally
                {
                    // The restore runs on every exit, including the early returns after a route
                    // error.
                    flightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization = flightLevelOptimizationInFlightSpec;
                }
            }


            return nonValidRoutes;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="specificRouteType"></param>
        /// <param name="flightSpec"></param>
        /// <param name="flightRoute"></param>
        ///  <param name="errorResult"></param>
        private void ShowRoute(SpecificRouteType specificRouteType, EFlightSpecification flightSpec, EFlightRoute flightRoute, ref FlightSpecificationErrorResult errorResult)
        {
            // Only logs the chosen route at info level, with its source, ATC route, procedure
            // identifiers and runways. A missing source is logged as "??", and missing procedures
            // as empty strings.
            var rwDep = FlightRouteExtensionMethods.DepartureRunway(flightSpec, specificRouteType);
            var dep_id = null == rwDep ? string.Empty : rwDep.Identifier;
            var rwDest = FlightRouteExtensionMethods.DestinationRunway(flightSpec, specificRouteType);
            var dest_id = null == rwDest ? string.Empty : rwDest.Identifier;
            string STAR = "";
            if (flightRoute.SID != null)
            {
                STAR = flightRoute.SID.Identifier;
            }
            string SID = "";
            if (flightRoute.STAR != null)
            {
                SID = flightRoute.STAR.Identifier;
            }
            string APP = "";
            if (flightRoute.Approach != null)
            {
                APP = flightRoute.Approach.Identifier;
            }
            string routeSourceName = "??";
            if (flightRoute.RouteSource != null)
            {
                routeSourceName = flightRoute.RouteSource.ShortName;
            }

            m_log.InfoFormat("{1} - Source='{8}' ATCRoute='{2}' SIDId='{3}' DepRunway='{4}' STARId='{5}' DestRunway='{6}' ApproachId='{7}'", "", specificRouteType.ToString(), flightRoute.ATCRoute, STAR, dep_id, SID, dest_id, APP, routeSourceName);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="iRouteTypeFor"></param>
        /// <param name="iRouteFromType"></param>
        /// <param name="iUseSpecifiedATCRoutingForFilingFromRouteSetting"></param>
        /// <param name="iFlightSpec"></param>
        /// <param name="iRouteTo"></param>
        /// <param name="iDepartureAirport"></param>
        /// <param name="iDestinationAirport"></param>
        /// <param name="sidStarCalculationSpecification"></param>
        /// <param name="errorResult"></param>
        /// <param name="iRouteUploadType"></param>
        /// <returns></returns>
        private CheapestRouteResult GetCheapestRoute(SpecificRouteType iRouteTypeFor,
            TypeOfUseRouteFromSettings iRouteFromType,
            bool iUseSpecifiedATCRoutingForFilingFromRouteSetting,
            EFlightSpecification iFlightSpec,
            string iRouteTo,
            IAirport iDepartureAirport,
            IAirport iDestinationAirport,
            IESIDSTARCalculationSpecification sidStarCalculationSpecification,
            ref FlightSpecificationErrorResult errorResult,
            TypeOfRouteUploadSettings iRouteUploadType = TypeOfRouteUploadSettings.OnlyValidAtcRoutesAllowed)
        {
            var cheapestRouteResult = default(CheapestRouteResult);
            try
            {
                // The destination search passes the configured route upload type. Alternate and
                // take-off alternate searches rely on the default OnlyValidAtcRoutesAllowed.
                RaiseProgressEvent(iFlightSpec.MagicStringWithTime, String.Format("{0} route - Source: {1}", iRouteTypeFor.ToString(), iRouteFromType.ToString()));

                var features = ConfigurationHelper.GetConfiguration(m_User).Features;
                // The three feature flags are written onto the SID/STAR specification passed in,
                // so the caller's object keeps them after the call.
                sidStarCalculationSpecification.ShouldAlwaysConnectApproachesToStars = features.ShouldAlwaysConnectApproachesToStarsBool;
                sidStarCalculationSpecification.ShouldAddApproachEnrouteTransitionsToSTARList = features.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
                sidStarCalculationSpecification.ShouldUseMissedApproachForAlternateRoutes = features.ShouldUseMissedApproachForAlternateRoutesBool;

                Dictionary<string, List<string>> noUseSids = iFlightSpec.GetNoUseSids(iDepartureAirport);
                Dictionary<string, List<string>> noUseStars = iFlightSpec.GetNoUseStars(iDestinationAirport);
                var standardViaNotViaList = GetViaNotViaData(iFlightSpec).ToList();
                var navigationDataManager = NavigationDataManagerAccessor.Instance(iFlightSpec.DepartureTime, true);
                // Standard via and not-via points are resolved against navigation data for the
                // departure time. If loading them ever failed, GetViaNotViaData returns empty
                // lists and the search runs without them.
                var viaPointList = standardViaNotViaList.GetViaPoints(navigationDataManager);
                var notViaPointList = standardViaNotViaList.GetNotViaPoints(navigationDataManager);

                cheapestRouteResult = FlightRouteExtensionMethods.GetCheapestRoute(
                            iRouteTypeFor,
                            iRouteFromType,
                            iUseSpecifiedATCRoutingForFilingFromRouteSetting,
                            iFlightSpec,
                            iRouteTo,
                            iDepartureAirport,
                            iDestinationAirport,
                            RouteManager,
                            UserSettings,
                            GetFlightCalculator(iFlightSpec),
                            iRouteUploadType,
                            sidStarCalculationSpecification,
                            noUseSids,
                            noUseStars,
                            viaPointList,
                            notViaPointList);
                
                if (null != cheapestRouteResult && null != cheapestRouteResult.CheapestRoute)
                {
                    // Extra procedure distance is added only to a found route. An exception here
                    // is the case the catch below can absorb, because the result has already been
                    // assigned.
                    FlightRouteExtensionMethods.UpdateAdditionalProcedureDistance(m_User, cheapestRouteResult.CheapestRoute);
                }
            }
            catch (ASFlightErrorCalculationException fex)
            {
                // The calculation exception is wrapped with the route type in its message, so the
                // loop's email shows which search failed.
                throw new ASFlightErrorCalculationException(String.Format("GetCheapestRoute: Type='{0}'\n{1}", iRouteTypeFor.ToString(), fex.Message), fex);
            }
            catch (Exception ex)
            {
                // Any other failure is logged at debug level. The caller gets the result if one
                // was assigned before the failure; otherwise the exception is passed on.
                m_log.Debug("GetCheapestRoute: ", ex);
                if (null == cheapestRouteResult)
                    throw;
            }

            // A failed dynamic route generation is only logged, and only when the route source is
            // not Fpl. The result is still returned unchanged.
            if (!iRouteFromType.Equals(TypeOfUseRouteFromSettings.Fpl) && cheapestRouteResult.DynamicRouteGenerationResult != null && !cheapestRouteResult.DynamicRouteGenerationResult.Success)
            {
                string msg = String.Format("Error generating dynamic route: Setting: <{2}> - ErrorCode: <{0}> - {1}", cheapestRouteResult.DynamicRouteGenerationResult.ErrorCode, cheapestRouteResult.DynamicRouteGenerationResult.ErrorText, iRouteFromType.ToString());
                m_log.CriticalError(msg);
            }

            return cheapestRouteResult;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="ShouldFlightlevelChangeDueToRouteChange"></param>
        /// <param name="oldFlightLevel"></param>
        /// <param name="newRoute"></param>
        /// <returns></returns>
        private int UpdateFlightlevelFromFlightRoute(bool ShouldFlightlevelChangeDueToRouteChange, int oldFlightLevel, EFlightRoute newRoute)
        {
            // A positive route level replaces the old one: old 120 with route level 150 gives 150,
            // while a route level of 0 or no route keeps 120.
            int flightLevelToBeUsed = oldFlightLevel;

            if (null != newRoute)
            {
                if (newRoute.FlightLevel > 0)
                    flightLevelToBeUsed = newRoute.FlightLevel;
            }
            return flightLevelToBeUsed;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        ///  <param name="errorResult"></param>
        private void SetStandardAlternateATCRoute(EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // For each standard alternate, a first standard route from the destination is searched
            // on its own. A failure for one alternate is logged at debug level and skipped, and
            // only routes with a non-empty ATC route are kept. The list is replaced only when
            // alternates and a repository exist.
            if (flightSpec.StandardAlternateAirportList.Any() && null != RouteManager && null != RouteManager.GetCompanyRouteRepository(m_User))
            {
                List<EFlightRoute> list = new List<EFlightRoute>();
                foreach (var standardAlternateAirport in flightSpec.StandardAlternateAirportList)
                {
                    try
                    {
                        IESIDSTARCalculationSpecification sidStarCalculationSpecification = flightSpec.GetSidStarCalculationSpecification(string.Empty, string.Empty);
                        Dictionary<string, List<string>> noUseSids = flightSpec.GetNoUseSids(flightSpec.DestinationAirport);
                        Dictionary<string, List<string>> noUseStars = flightSpec.GetNoUseStars(standardAlternateAirport.AlternateAirport);
                        var standardViaNotViaList = GetViaNotViaData(flightSpec).ToList();
                        var navigationDataManager = NavigationDataManagerAccessor.Instance(flightSpec.DepartureTime, true);
                        var viaPointList = standardViaNotViaList.GetViaPoints(navigationDataManager);
                        var notViaPointList = standardViaNotViaList.GetNotViaPoints(navigationDataManager);

                        var specificFeaturesConfiguration = ConfigurationHelper.GetConfiguration(m_User).Features;
                        sidStarCalculationSpecification.ShouldAlwaysConnectApproachesToStars = specificFeaturesConfiguration.ShouldAlwaysConnectApproachesToStarsBool;
                        sidStarCalculationSpecification.ShouldAddApproachEnrouteTransitionsToSTARList = specificFeaturesConfiguration.AllowUsingEnrouteTransitionApproachesInsteadOfSTARsBool;
                        sidStarCalculationSpecification.ShouldUseMissedApproachForAlternateRoutes = specificFeaturesConfiguration.ShouldUseMissedApproachForAlternateRoutesBool;

                        var cheapestRoute = FlightRouteExtensionMethods.GetFirstStandardAlternateRoute(SpecificRouteType.StandardAlternateRoute, false, flightSpec, "Y",
                            flightSpec.DestinationAirport, standardAlternateAirport.AlternateAirport, RouteManager, UserSettings,
                            GetFlightCalculator(flightSpec), sidStarCalculationSpecification, noUseSids, noUseStars,
                            viaPointList, notViaPointList);

                        if (cheapestRoute != null && !string.IsNullOrEmpty(cheapestRoute.ATCRoute))
                            list.Add(cheapestRoute);
                    }
                    catch (Exception ex)
                    {
                        m_log.DebugFormat("StandardAlternateATCRouteList: {0}", ex.Message);
                    }
                }
                flightSpec.StandardAlternateATCRouteList = list;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <returns></returns>
        public IEnumerable<IEViaNotVia> GetViaNotViaData(EFlightSpecification flightSpec)
        {
            try
            {
                // After the first failure m_ViaNotViaAvailable stays false for the life of this
                // controller. Later flights then get an empty list without another attempt.
                return
                    m_ViaNotViaAvailable ?
                    Domain.ASFlight.Mediator.MStandardViaNotViaManager.StaticGetStandardViaNotVia((flightSpec)) :
                    new List<IEViaNotVia>(); // No ViaNotVia found, return empty list
            }
            catch (Exception ex)
            {
                m_log.Warning(String.Format("Exception while loading standard Via/NotVia data"), ex);
                m_ViaNotViaAvailable = false;
                return new List<IEViaNotVia>(); // No ViaNotVia found, return empty list
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="errorResult"></param>
        private void SetLocalTimeForAirports(EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // Local airport times are created only when the LocalTimeOn feature is enabled.
            // Otherwise the specification is left unchanged.
            bool showLocalzTime = ConfigurationHelper.GetConfiguration(m_User).Features.LocalTimeOnBool;
            if (null != flightSpec && showLocalzTime)
            {
                ASLocalTimeAdapter utility = new ASLocalTimeAdapter();
                utility.CreateLocalTimeForAirports(flightSpec);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="errorResult"></param>
        /// <param name="iFlightCalculationType"></param>
        /// <returns></returns>
        private IFlightLog CalculateFlight(EFlightSpecification flightSpec, EFlightCalculationType iFlightCalculationType, ref FlightSpecificationErrorResult errorResult)
        {
            // Retries once on ASFlightLogCalculationException: the first failure is logged and the
            // loop repeats, the second is rethrown. Calculation-error exceptions are rethrown at
            // once; parser and other errors are logged critically and rethrown. The method either
            // returns a log or throws, and each attempt uses a fresh calculator.
            bool didRetry = false;
            while (true)
            {
                try
                {
                    var flightCalculator = GetFlightCalculator(flightSpec);
                    var flightLog = flightCalculator.CalculateFlightLog(flightSpec, flightSpec.FlightRoute, iFlightCalculationType);
                    return flightLog;
                }
                // Rethrow the inner exceptions
                catch (ASFlightErrorCalculationException)
                {
                    throw;
                }
                // If Nuctrl timeout error - calculate once again
                catch (ASFlightLogCalculationException ex)
                {
                    if (!didRetry)
                    {
                        didRetry = true;
                        m_log.Info("Flight calculation error occoured, trying to restart PPS exe", ex);
                        continue;
                    }
                    else
                    {
                        m_log.Info("Flight calculation error occoured", ex);
                        throw;
                    }
                }
                catch (Domain.ASFlight.ASFlightParserException parsingException)
                {
                    m_log.CriticalError("Error during parsing of flightlog result", parsingException);
                    throw;
                }
                catch (System.Exception ex)
                {
                    m_log.CriticalError("Flight calculation error occoured", ex);
                    throw;
                }
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <returns></returns>
        private IFlightCalculator GetFlightCalculator(EFlightSpecification flightSpec)
        {
            var currentUser = flightSpec.User;
            // A new PPSRedirect calculator is requested from the factory on every call; nothing is
            // cached in this class.
            return Domain.ASFlight.FlightCalculation.MFlightCalculatorFactory.Instance.CreateCalculator(Domain.ASFlight.FlightCalculation.FlightCalculatorType.PPSRedirect, flightSpec);
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flight"></param>
        /// <param name="message"></param>
        private void RaiseProgressEvent(string flight, string message)
        {
            // Subscribers run synchronously on the calling thread, so a slow handler slows the
            // whole dispatch pass.
            if (this.ProgressUpdated != null)
                this.ProgressUpdated(this, new AutoDispatchProgressEventArgs(flight, message));
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="log"></param>
        /// <param name="flightSpec"></param>
        /// <param name="singleEngineOpsPdfPath"></param>
        /// <returns></returns>
        private string UploadFlightToCrewBriefing(IFlightLog log, EFlightSpecification flightSpec, string singleEngineOpsPdfPath)
        {
            // Returns null on success and a message on failure. The step value (1 FMS ident, 2
            // uploader setup, 3 upload) goes into the message so the failing stage can be
            // identified.
            string message = null;

            string step = "0";
            try
            {
                step = "1";
                // For an aircraft with an FMS and ShouldUploadFMS set, every $UniqueFMSId$ token
                // in the mainlog text is replaced by a counter from the service before the upload.
                if ((log.Parrent.Aircraft.FMS != null) && ((log.Parrent as EFlightSpecification).ShouldUploadFMS))
                {
                    m_log.Info("Fixing FMS upload ident");
                    // CR: 3361261: Fix FMS upload ident
                    using (SelnoTix.Foundation.ASWebServices.Interfaces.IPPSToCrewBriefingService service = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                    {
                        short fmsUniqueNumber = service.GetUniqueFspUploadNumberCounter(m_User);
                        log.MainLogContent.MainlogFileContent = log.MainLogContent.MainlogFileContent.Replace("$UniqueFMSId$", fmsUniqueNumber.ToString());
                    }
                }

                step = "2";
                var uploader = new PPS8CBFlightlogUploader();
                uploader.CurrentUser = m_User;
                if ((log.Parrent.Aircraft.FMS != null) && ((log.Parrent as EFlightSpecification).ShouldUploadFMS))
                {
                    m_log.Debug("Enabling FMS upload");
                    uploader.IsFMSUploadEnabled = true;
                }
                else
                {
                    m_log.Debug("Disabling FMS upload");
                    uploader.IsFMSUploadEnabled = false;
                }

                step = "3";
                var result = uploader.UploadFlightlog(log as EFlightLog);
                // A Failure result builds the message from the step and any result text. The
                // caller treats a non-empty message as a failed upload and throws.
                if (result.Result.Equals(CBUploadResult.Failure))
                {
                    message = string.Format("Failed to upload flight to CrewBriefing (Step={0}).", step);
                    if (!string.IsNullOrEmpty(result.ResultMessage))
                        message += string.Format("\r\n{0}", result.ResultMessage);
                    if (!string.IsNullOrEmpty(result.ErrorDescription))
                        message += string.Format("\r\n{0}", result.ErrorDescription);

                    m_log.Warning(message);
                }
                else
                {
                    m_log.Info("Succesfully uploaded flight to CrewBriefing");
                    // After a successful upload, the single-engine report is sent only when
                    // ShouldUploadSET is set and a PDF path exists. CrewBriefingId is taken from
                    // the upload result first, before that report upload.
                    if (flightSpec.ShouldUploadSET && !string.IsNullOrEmpty(singleEngineOpsPdfPath))
                    {
                        flightSpec.CrewBriefingId = result.FlightlogIdInt;
                        UploadSingleEngineReportToCrewBriefing(flightSpec, singleEngineOpsPdfPath);
                    }

                    try
                    {
                        // A failed traylog upload is only logged and leaves message null, so the
                        // flight still counts as uploaded.
                        uploader.UploadTraylog(log as EFlightLog, true); // Log file (Distribuerede fly)
                    }
                    catch (System.Exception exTray)
                    {
                        m_log.Warning(string.Format("An error occurred during Traylog upload\r\n{0}", exTray));
                    }
                }
            }
            catch (CBAddFlightException aex)
            {
                // An error code missing from the exception is shown as "???", so the message
                // always has the ErrorCode line.
                message = string.Format("An error occurred during upload to CrewBriefing (Step={0}).\r\nErrorCode: {1}\r\n{2}", step, string.IsNullOrEmpty(aex.ErrorCode) ? "???" : aex.ErrorCode, aex.Message);
                m_log.Warning(string.Format("{0}\r\n{1}", message, aex));
            }
            catch (Exception ex)
            {
                message = string.Format("An error occurred during upload to CrewBriefing (Step={0}).\r\n{1}", step, ex.Message);
                m_log.Warning(string.Format("{0}\r\n{1}", message, ex));
            }
            return message;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightLog"></param>
        /// <returns></returns>
        private AFTNAddressesCollection GetAFTNAddresses(EFlightLog flightLog)
        {
            AFTNAddressesCollection addeses = null;

            // First look for specified address collection
            addeses = flightLog.Parrent.UserSpecifiedAFTNAdresses as AFTNAddressesCollection;

            // User-specified addresses win when they have at least one item; an empty or missing
            // collection falls back to the log's default addresses.
            if (null == addeses || addeses.AllItems.Count == 0)
            {
                // If null, use default address collection
                addeses = flightLog.AFTNAddresses;
            }

            return addeses;
        }

        /// <summary>
        /// Submits the flight data using the AMEXSYUploadService. and the provided AFTNAddresses which was given in the PPS userprofile.
        /// </summary>
        /// <param name="log"></param>
        /// <returns></returns>
        private string UploadFlightToAMEXSY(EFlightLog log)
        {
            string message = null;

            string step = "0";
            try
            {
                step = "1";
                var addresses = GetAFTNAddresses(log); // Any user-specified AFTN-addresses (primary and secondary)

                step = "2";
                // With UseTESTCFMU set, a test address collection replaces the user's addresses
                // before filing.
                if (UserSettings.UseTESTCFMU)
                {
                    addresses = AMEXSYFlightUploaderBase.CreateTestAdressCollection(); // Test-flight
                }

                step = "3";
                this.m_amexsyUploadController.CurrentUser = m_User;
                AMEXSYUploadFlightResult result = this.m_amexsyUploadController.UploadToAmexsy(log, addresses);

                step = "4";
                string filingAddressInfo = "None";
                if (null != addresses && addresses.AllItems.Count > 0)
                    filingAddressInfo = addresses.ToString();

                string amexsyFiligingType = m_amexsyUploadController.GetAmexsyFilingType(m_User, log.Aircraft);
                // A non-success result produces a message with the filing type, the addresses and
                // the user name. Success returns null, which UploadFlight reads as no error.
                if (result.Result != CBUploadResult.Success)
                {
                    message = "An error occurred during upload to AMEXSY (" + amexsyFiligingType + ")"
                        + " with AFTNAdresses (" + filingAddressInfo + ") for User (" + m_User.UserName.UserName + ")"
                        + " - (Step=" + step + ").\r\n" + result.ResultMessage + "\r\n" + result.ErrorDescription;
                    m_log.Warning(message);
                }
                else
                {
                    string okMessage = "Succesfully uploaded flight to AMEXSY (" + amexsyFiligingType + ") with AFTNAdresses (" + filingAddressInfo + ")";
                    m_log.Info(okMessage);
                }
            }
            catch (Exception ex)
            {
                message = string.Format("An error occurred during upload to AMEXSY (Step={1}).\r\n{0}", ex.Message, step);
                m_log.Warning(message, ex);
            }
            return message;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="flightLog"></param>
        /// <param name="errorResult"></param>
        /// <returns></returns>
        private IFlightLog ProcessMainlogData(EFlightSpecification flightSpec, IFlightLog flightLog, ref FlightSpecificationErrorResult errorResult)
        {
            // Any signature setting other than Disabled makes the specification use auto signature
            // before the fillers run.
            if (ConfigurationHelper.GetConfiguration(m_User).Features.SignatureSetting != SignatureSettings.Disabled)
                flightSpec.SignatureSignoffMethod = ESignatureSignoffMethodType.AutoSignature;

            // The CSV filler runs before the calculated-data filler; both write into the same log,
            // which is returned unchanged.
            m_FlightDataCompleterEngine.GetAndFillData(FillerDataTypes.CSVDataFiller, flightSpec, flightLog);
            m_FlightDataCompleterEngine.GetAndFillData(FillerDataTypes.CalculatedDataFiller, flightSpec, flightLog);

            return flightLog;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        private static string GetLastDispatcherPath()
        {
            // The file is stored in the user's temp directory. GetDispatcher reads it only when
            // autodisp.csv does not exist.
            return System.IO.Path.Combine(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempDir().Path, "lastdispatcher.txt");
        }

        /// <summary>
        /// 
        /// </summary>
        /// <returns></returns>
        private ECrewMember GetDispatcher()
        {
            // The dispatcher comes from the first line of autodisp.csv in the shared account
            // directory. If that file is missing, it comes from lastdispatcher.txt, and otherwise
            // from the user name. Any error is logged and leaves the dispatcher null.
            ECrewMember crewMember = null;
            string disp = null;

            try
            {
                Utility.ASIoUtility.ASDirectory dataDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(m_User.CurrentAccount);

                string fileName = "autodisp.csv";

                System.IO.FileInfo csvFile = new System.IO.FileInfo(dataDir.Path + "\\" + fileName);
                if (csvFile.Exists)
                {
                    using (StreamReader reader = new StreamReader(csvFile.FullName))
                    {
                        // Only the first line of autodisp.csv is read. An empty file gives no
                        // dispatcher here, so the user name below is used.
                        string[] line = (reader.ReadLine() ?? string.Empty).Split(new char[] { ',' });
                        // Only the Disp1 column is read, with quotes stripped. A blank column does
                        // not fall back to lastdispatcher.txt, only to the user name. A line with
                        // too few columns raises an exception that the catch below logs.
                        if (!string.IsNullOrWhiteSpace(line[(int)FlightDataRefHelper.Attribute.Disp1]))
                        {
                            disp = line[(int)FlightDataRefHelper.Attribute.Disp1].Replace("\"", "");
                        }
                    }
                }
                else if (File.Exists(GetLastDispatcherPath()))
                {
                    // The whole file text is used as the dispatcher id, without trimming.
                    disp = File.ReadAllText(GetLastDispatcherPath(), Encoding.UTF8);
                }

                if (string.IsNullOrEmpty(disp) && !string.IsNullOrEmpty(m_User.UserName.UserName))
                    disp = m_User.UserName.UserName;

                if (!string.IsNullOrEmpty(disp))
                    crewMember = new ECustomCrewMember { CrewMemberID = disp };
            }
            catch (System.IO.IOException exIO)
            {
                m_log.Warning("IO Exeption when reading disp.csv file", exIO);
            }
            catch (Exception ex)
            {
                m_log.Warning("Exception during load of dispatcher", ex);
            }
            return crewMember;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="valueString"></param>
        /// <param name="mass"></param>
        /// <returns></returns>
        private bool ParseToASMassValue(string valueString, out ASMass mass)
        {
            double valueDouble;
            // Parsing uses the invariant culture with the Float style: "1234.5" and "-350"
            // succeed, while "1,234" fails because thousands separators are not allowed. The value
            // is always read as pounds.
            if (!Double.TryParse(valueString, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out valueDouble))
            {
                mass = null;
                return false;
            }

            mass = ASMass.Create<Pound>(valueDouble);
            return true;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="flightlog"></param>
        /// <returns></returns>
        private bool FlightExceedingMassLimits(EFlightSpecification flightSpec, EFlightLog flightlog)
        {
            // Zero fuel mass comes from the specification and is always checked. Ramp, take-off
            // and landing masses come from the log and are checked only when a log is given. The
            // first mass over its maximum returns true.
            ASMass maxZeroFuelMass = flightSpec.AircraftState.Aircraft.Type.MaxZeroFuelMass;
            if (flightSpec.ZeroFuelMass.BiggerThan(maxZeroFuelMass, 1))
            {
                return true;
            }

            ASMass maxRampMass = flightSpec.AircraftState.Aircraft.Type.MaxRampMass;
            if (flightlog != null)
            {
                if (flightlog.AircraftRampMass.BiggerThan(maxRampMass, 1))
                {
                    return true;
                }
            }

            ASMass maxTakeOffMass = flightSpec.AircraftState.Aircraft.Type.MaxTakeOffMass;
            if (flightlog != null)
            {
                if (flightlog.AircraftTakeoffMass.BiggerThan(maxTakeOffMass, 1))
                {
                    return true;
                }
            }

            ASMass maxLandingMass = flightSpec.AircraftState.Aircraft.Type.MaxLandingMass;
            if (flightlog != null)
            {
                if (flightlog.AircraftLandingMass.BiggerThan(maxLandingMass, 1))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="flightLog"></param>
        /// <param name="errorResult"></param>
        /// <returns></returns>
        private AutoDispatchSingleEngineOpsResult PerformSingleEngineOps(EFlightSpecification flightSpec, IFlightLog flightLog, ref FlightSpecificationErrorResult errorResult)
        {
            AutoDispatchSingleEngineOpsResult result = null;

            try
            {
                // The report is generated only when the calculation state is Ok, and its result
                // replaces the calculation result, which is how PdfPath reaches the caller.
                result = PerformSingleEngineOpsCalculation(flightSpec, flightLog);

                if (result.State == AutoDispatchSingleEngineOpsState.Ok)
                {
                    result = GenerateSingleEngineOpsReport(flightSpec, flightLog);
                    if (result.State == AutoDispatchSingleEngineOpsState.Ok && null != flightLog.MainLogContent && null != flightLog.MainLogContent.MainlogFileContent)
                    {
                        RaiseProgressEvent(flightSpec.MagicStringWithTime, String.Format("Generating Single Engine Ops SETData"));
                        string setDataText = Domain.ASFlight.Mediator.MSingleEngineOpsReportGenerator.GenerateSETData(flightSpec, flightLog.MainLogContent.MainlogFileContent);
                        // The SET data is accepted only if it contains the marker
                        // "@@STARTSEOPSAPTS" after its first character. Otherwise the mainlog
                        // stays as it was and the result is switched to Error.
                        if (!string.IsNullOrEmpty(setDataText) && setDataText.IndexOf("@@STARTSEOPSAPTS", StringComparison.Ordinal) > 0)
                        {
                            flightLog.MainLogContent.MainlogFileContent = setDataText;
                        }
                        else
                        {
                            string sopsErrorMessage = string.Format("PerformSingleEngineOps - Missing SETData for PPS account: {0}, FLT id: {1}", m_User.CurrentAccount.ICAO_ID, flightSpec.FLTNumber);
                            m_log.CriticalError(sopsErrorMessage);
                            result.State = AutoDispatchSingleEngineOpsState.Error;
                            result.ErrorMessage = sopsErrorMessage;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                string errormessage = string.Format("PerformSingleEngineOps - Unknown error for PPS account: {0}, FLT id: {1}", m_User.CurrentAccount.ICAO_ID, flightSpec.FLTNumber);
                m_log.CriticalError(errormessage, ex);
                // On an exception a new error result is returned without a PdfPath, so no
                // single-engine report is uploaded for the flight.
                result = new AutoDispatchSingleEngineOpsResult();
                result.State = AutoDispatchSingleEngineOpsState.Error;
                result.ErrorMessage = string.Format("{0}\n\r{1}", errormessage, ex.Message);
            }

            return result;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="flightLog"></param>
        /// <returns></returns>
        private AutoDispatchSingleEngineOpsResult PerformSingleEngineOpsCalculation(EFlightSpecification flightSpec, IFlightLog flightLog)
        {
            AutoDispatchSingleEngineOpsResult result = new AutoDispatchSingleEngineOpsResult();
            try
            {
                // An aircraft that does not print the single-engine report gets a new result with
                // its default state and no calculation.
                if (flightSpec.Aircraft.ShouldPrintSingleEngineOpsReport == false)
                    return result;

                Business.Logic.Aviation.Route.ATCRouteResolver.IATCRouteResolverResult routeResult = new Business.Logic.Aviation.Route.ATCRouteResolver.ATCRouteResolverResult();
                // The ATC route is resolved first; if that fails, the resolver's error becomes the
                // result message and no calculation runs.
                if (!SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.SetResolvedRoute(flightSpec.DepartureTime, flightSpec.User, flightSpec.FlightRoute, ref routeResult))
                {
                    result.State = AutoDispatchSingleEngineOpsState.Error;
                    result.ErrorMessage = routeResult.ATCRouteError;
                    return result;
                }

                RaiseProgressEvent(flightSpec.MagicStringWithTime, String.Format("Calculating Single Engine Ops"));
                var sopsCalculator = SelnoTix.Domain.ASFlight.Mediator.MSingleEngineOpsCalculator.Instance(flightSpec, flightLog);
                var message = sopsCalculator.Calculate(); // execute sops calculation
                // The calculator returns an empty message on success; any text marks the result as
                // Error and is kept as its message.
                result.State = string.IsNullOrEmpty(message) ? AutoDispatchSingleEngineOpsState.Ok : AutoDispatchSingleEngineOpsState.Error;
                result.ErrorMessage = message;
            }
            catch (System.Exception ex)
            {
                string errormessage = String.Format("An error occured during flight Single Engine Ops calculation for PPS account: {0}, FLT id: {1} \n \r Calculation will be aborted", m_User.CurrentAccount.ICAO_ID, flightSpec.FLTNumber);
                m_log.CriticalError(errormessage, ex);
                result.State = AutoDispatchSingleEngineOpsState.Error;
                result.ErrorMessage = errormessage;
            }
            return result;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="flightLog"></param>
        /// <returns></returns>
        public AutoDispatchSingleEngineOpsResult GenerateSingleEngineOpsReport(EFlightSpecification flightSpec, IFlightLog flightLog)
        {
            AutoDispatchSingleEngineOpsResult result = new AutoDispatchSingleEngineOpsResult();
            try
            {
                // Create Single Engine Ops PDF Document
                RaiseProgressEvent(flightSpec.MagicStringWithTime, String.Format("Generating Single Engine Ops Report"));
                // State is set to Ok before the PDF path is generated; an exception during
                // generation switches it to Error with the exception text.
                result.State = AutoDispatchSingleEngineOpsState.Ok;
                result.PdfPath = m_DocumentMananger.GenerateSingleEngineOpsPdfPath(flightSpec, flightLog, flightSpec.User);
            }
            catch (System.Exception ex)
            {
                string errormessage = String.Format("An error occured during flight Single Engine Ops generation of report for PPS account: {0}, FLT id: {1}\n\r{2}", m_User.CurrentAccount.ICAO_ID, flightSpec.FLTNumber, ex.Message);
                m_log.CriticalError(errormessage, ex);
                result.State = AutoDispatchSingleEngineOpsState.Error;
                result.ErrorMessage = errormessage;
            }
            return result;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flightSpec"></param>
        /// <param name="path"></param>
        private void UploadSingleEngineReportToCrewBriefing(EFlightSpecification flightSpec, string path)
        {
            var documentType = "Single Engine Ops Report";
            try
            {
                RaiseProgressEvent(flightSpec.MagicStringWithTime, String.Format("Upload Single Engine Ops report"));
                // A failed report upload, whether by returning false or throwing, is only logged
                // and does not change the outcome of the flight's CB upload.
                if (SelnoTix.ASDocumentUpload.Mediator.MPPSDocumentUploadManager.UploadSingleEngineOpsDocument(flightSpec, path))
                {
                    RaiseProgressEvent(flightSpec.MagicStringWithTime, String.Format("Succesfully uploaded {0} to CrewBriefing", documentType));
                }
                else
                {
                    m_log.WarningFormat("Upload of {0} to CrewBriefing failed", documentType);
                }
            }
            catch (System.Exception ex)
            {
                string msg = String.Format("Single Engine Ops - Upload of {0} to CrewBriefing failed", documentType);
                m_log.CriticalError(msg, ex);
            }
        }

        /// <summary>
        /// 
        /// </summary>
        private int FilingEETThreshold
        {
            get
            {
                // Defaults to 1 minute when the app setting is missing or empty. int.TryParse
                // writes 0 to its out argument on failure, so a non-numeric value gives 0. With 0,
                // pending recalculations re-file and any EET difference above zero counts. The
                // setting is read on every access.
                int eTThreashold = 1;
                try
                {
                    string configKey = ConfigurationManager.AppSettings["FilingEETThreshold"];
                    if (!string.IsNullOrEmpty(configKey))
                    {
                        int.TryParse(configKey, out eTThreashold);
                    }
                }
                catch (Exception)
                {
                }
                return eTThreashold;
            }
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="flight"></param>
        /// <param name="flightSpec"></param>
        /// <param name="errorResult"></param>
        /// <returns></returns>
        private EnrouteTerrainAnalysisResult PerformEnrouteTerrainAnalysis(IEScheduledFlightAuto flight, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            // With terrain analysis switched off, a new result is returned at once. Otherwise a
            // Mini_Route calculation produces the log sent to the analysis, and failures set
            // ErrorOccurred with Error5000, which leads to the terrain-analysis-failed email.
            EnrouteTerrainAnalysisResult enrouteTerrainAnalysisResult = new EnrouteTerrainAnalysisResult();
            try
            {

                var specificFeaturesConfiguration = ConfigurationHelper.GetConfiguration(m_User).Features;
                if (specificFeaturesConfiguration.PerformTerrainAnalysisCheckBool == false)
                    return enrouteTerrainAnalysisResult;

                // Do a quick calculation and generate log, that will be sent to the PPS Enroute Terrain Analysis web-service
                EFlightLog flightLog = (EFlightLog)this.PerformCalculation(flight, flightSpec, EFlightCalculationType.Mini_Route, ref errorResult);
                if (errorResult.ErrorOccurred)
                    return null;

                RaiseProgressEvent(flightSpec.MagicStringWithTime, String.Format("Generating EnrouteTerrain Analysis Report"));
                enrouteTerrainAnalysisResult = new EnrouteTerrainAnalysisHandler().CalculateEnrouteTerrainAnalysis(flightSpec, flightLog);
                // The analysis result is stored on the specification whether it succeeded or not,
                // so later steps can read it.
                flightSpec.EnrouteTerrainAnalysisReport = enrouteTerrainAnalysisResult;

                if (enrouteTerrainAnalysisResult.State.Equals(EnrouteTerrainAnalysisResultStateTypes.Failure))
                {
                    RaiseProgressEvent(flightSpec.MagicStringWithTime, ENROUTETERRAINANALYSISFAILED);
                    errorResult.ErrorOccurred = true;
                    errorResult.ErrorCode = FlightSpecificationErrorCode.Error5000;
                    errorResult.ErrorString = enrouteTerrainAnalysisResult.Error;
                    string error = enrouteTerrainAnalysisResult.GetMessage(EnrouteTerrainAnalysisResultMessageTypes.EnrouteTerrains);
                    if (!string.IsNullOrEmpty(error))
                    {
                        // The error string combines the analysis error with the terrain message
                        // when one exists, for example "error text.\nterrain text.".
                        errorResult.ErrorString = string.Format("{0}.\n{1}.", errorResult.ErrorString, error);
                    }
                    return enrouteTerrainAnalysisResult;
                }
                else
                {
                    RaiseProgressEvent(flightSpec.MagicStringWithTime, enrouteTerrainAnalysisResult.GetMessage(EnrouteTerrainAnalysisResultMessageTypes.Takeoff));
                }
            }
            catch (System.ServiceModel.EndpointNotFoundException ex)
            {
                // A missing service endpoint gets its own text. Every other exception, including
                // one from the Mini_Route calculation, is reported under the general failure text
                // with the same code.
                RaiseProgressEvent(flightSpec.MagicStringWithTime, ENROUTETERRAINANALYSISNOENDPOINT);
                m_log.CriticalError(ENROUTETERRAINANALYSISNOENDPOINT, ex);
                errorResult.ErrorOccurred = true;
                errorResult.ErrorCode = FlightSpecificationErrorCode.Error5000;
                errorResult.ErrorString = ENROUTETERRAINANALYSISNOENDPOINT;

            }
            catch (System.Exception ex)
            {
                RaiseProgressEvent(flightSpec.MagicStringWithTime, ENROUTETERRAINANALYSISFAILED);
                m_log.CriticalError(ENROUTETERRAINANALYSISFAILED, ex);
                errorResult.ErrorOccurred = true;
                errorResult.ErrorCode = FlightSpecificationErrorCode.Error5000;
                errorResult.ErrorString = ENROUTETERRAINANALYSISFAILED;
            }

            return enrouteTerrainAnalysisResult;
        }
    }
}
