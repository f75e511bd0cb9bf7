/*
 * Holds the flight-specification, flight-log and dispatch side of the flight data controller.
 * Setting FlightSpec moves its change subscription to the new spec and runs OnSetFlightSpec.
 * Setting FlightLog hands the log to setFlightLog and then notifies the controller state. The many
 * time properties read the trip package of the current log. DispatchFlight runs the dispatch
 * calculation and then, based on its flags, uploads to CrewBriefing or AMEXSY and opens the PDF
 * log. The CrewBriefing upload has a prepare step (BeginUploadFlightToCrewBriefing) and a commit
 * step (FinalizeUploadFlightToCrewBriefing). Both steps share the m_CBFlightLogUploader and
 * m_PrepResult fields, and they also share FlightLog and PDFFlightLogPath with the PDF generator
 * thread.
 */
using System;
using System.Diagnostics;
using System.Threading;
using System.ServiceModel;
using System.Threading.Tasks;

using SelnoTix.Controller.DataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Exceptions;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Flight;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;

using ASInterfaces.UserInterfaces;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Controller.FlightDataController.Exceptions;
using SelnoTix.Controller.FlightDataController.NextLegFlightList;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Time;
using CErrorController;
using ConfigurationUtilities;

using SelnoTix.Utility.WelnoRex;

namespace SelnoTix.Controller.FlightDataController
{
    public partial class CFlightDataController : CThreadedDataController, IFlightDataController
    {
        /// <summary>
        /// Reads the cruise speed from the aircraft type's default cruise profile at the given
        /// flight level. For example, 350 builds an ISA point at 350 feet-flight-level with a
        /// second argument of 0. The speed is returned in NauticalMile units. A null aircraft gives
        /// 0.0. Any exception in the lookup chain also gives 0.0, for example a type that is not an
        /// EAircraftType, which makes the cast yield null.
        /// </summary>
        public double GetAircraftSpeed(EAircraft aircraft, int flightlevel)
        {
            try
            {
                double result = 0.0;
                if (aircraft != null)
                {
                    ASISAPoint aSISAPoint = new ASISAPoint(new ASFeetFlightLevel(flightlevel), 0);
                    result = (aircraft.Type as EAircraftType).CruiseProfileList.GetDefault().GetPerformanceData(aSISAPoint).Speed.In<NauticalMile>();
                }
                return result;
            }
            catch (Exception)
            {
                return 0.0;
            }
        }

        public double AircraftSpeedDeviation
        {
            get
            {
                if (FlightSpec == null)
                {
                    return 0.0;
                }
                return FlightSpec.AircraftSpeedDeviation;
            }
            set
            {
                if (FlightSpec == null)
                {
                    return;
                }
                // The auto-transaction is tied to this controller and to the
                // "AircraftSpeedDeviation" property name. Commit runs only after the assignment
                // has completed.
                using (ASPropertyAutoTransaction aSPropertyAutoTransaction = new ASPropertyAutoTransaction(this, new string[]
                {
                        "AircraftSpeedDeviation"
                }))
                {
                    // The MEL speed deviation, when it has a value, acts as an upper cap on the
                    // entered value. With a cap of 5, entering 8 stores 5 and entering 3 stores 3.
                    // If the MEL entry exists but its Value is null, num equals value and nothing
                    // is capped.
                    double num = value;
                    if (FlightSpec.MelSpecification != null && FlightSpec.MelSpecification.SpeedDeviation != null)
                    {
                        num = (FlightSpec.MelSpecification.SpeedDeviation.Value.HasValue ? FlightSpec.MelSpecification.SpeedDeviation.Value.Value : value);
                    }
                    if (value > num)
                    {
                        value = num;
                    }
                    FlightSpec.AircraftSpeedDeviation = value;
                    aSPropertyAutoTransaction.Commit();
                }
            }
        }

        public double AircraftFuelBurnDeviation
        {
            get
            {
                if (FlightSpec == null)
                {
                    return 0.0;
                }
                return FlightSpec.AircraftFuelBurnDeviation;
            }
            set
            {
                if (FlightSpec == null)
                {
                    return;
                }
                // Unlike the speed deviation, the fuel-burn deviation is stored without any cap.
                // It uses the same commit-after-assignment transaction pattern.
                using (ASPropertyAutoTransaction aSPropertyAutoTransaction = new ASPropertyAutoTransaction(this, new string[]
                {
                        "AircraftFuelBurnDeviation"
                }))
                {
                    FlightSpec.AircraftFuelBurnDeviation = value;
                    aSPropertyAutoTransaction.Commit();
                }
            }
        }

        public bool UserSelecedCruiseProfile
        {
            get;
            set;
        }

        /// <summary>
        /// This property reads FlightSpec with no null check, so it requires a flight specification
        /// to be set. The cost index is resolved for the current user.
        /// </summary>
        public int? ECONCostIndex
        {
            get
            {
                return FlightSpec.ECONCostIndex(base.User);
            }
        }

        /// <summary>
        /// Runs each time FlightSpec is set to a non-null specification, before the change handler
        /// is attached. It initialises the SID/STAR options, the non-JAR flag, the
        /// aircraft-dependent settings, the dispatcher name and the transaction controller from the
        /// user settings.
        /// </summary>
        public virtual void OnSetFlightSpec()
        {
            // This check comes first, before any of the steps below alter the specification. A
            // spec that already carries a fuel policy, or that was uploaded to CrewBriefing, is
            // flagged as overridden by the user.
            if (IsFuelPolicySet())
            {
                HasUserOverridenFuelPolicy = true;
            }
            // A fresh default set of SID/STAR options replaces whatever the spec carried. The
            // default SID and STAR distances then come from the user settings.
            FlightSpec.SIDSTARCalculationOptions = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            FlightSpec.SIDSTARCalculationOptions.DefaultSIDDistance = UserSettings.DefaultSIDDistance;
            FlightSpec.SIDSTARCalculationOptions.DefaultSTARDistance = UserSettings.DefaultSTARDistance;
            // UseLongestSIDSTAR takes precedence. FullSIDSTARCalculation is considered only when
            // the longest option is off.
            if (UserSettings.UseLongestSIDSTAR)
            {
                FlightSpec.SIDSTARCalculationOptions.UseLongestSIDSTAR = true;
            }
            else
            {
                if (UserSettings.UseFullSIDSTAR)
                {
                    FlightSpec.SIDSTARCalculationOptions.FullSIDSTARCalculation = true;
                }
            }
            if (UserSettings != null && !UserSettings.JAROps)
            {
                FlightSpec.UseNONJARCalculation = true;
            }
            // The aircraft handling runs only when the spec already names an aircraft. After
            // OnAircraftSet, a relative fuel policy gets the next-leg fuel as its upper bound,
            // provided that fuel is present.
            if (m_FlightSpec.Aircraft != null)
            {
                OnAircraftSet(m_FlightSpec.Aircraft);
                if (m_FlightSpec.NextLegFuel != null && m_FlightSpec.FuelPolicy != null && m_FlightSpec.FuelPolicy is ERelativeFuelPolicy)
                {
                    (m_FlightSpec.FuelPolicy as ERelativeFuelPolicy).UpperBound = FlightSpec.NextLegFuel;
                }
            }
            DispatcherName = LoadDispathcerName();
            // The spec's transaction controller is set to m_Subject as the last step of setup.
            m_FlightSpec.TransactionController = m_Subject;
        }

        public bool IsLocalTimeEnabled
        {
            get
            {
                return ConfigurationHelper.GetConfiguration(base.User).Features.LocalTimeOnBool;
            }
        }

        /// <summary>
        /// Each of the four local-time helpers does nothing when the spec, the airport or its
        /// position is missing, or when the local-time feature is off in the user's configuration.
        /// Each passes the airport coordinates and FlightSpec.DepartureTime to m_LocalTimeAdapter.
        /// </summary>
        private void UpdateDepartureAirportLocalTime()
        {
            if (FlightSpec == null || FlightSpec.DepartureAirport == null || FlightSpec.DepartureAirport.Position == null)
            {
                return;
            }
            if (IsLocalTimeEnabled)
            {
                ISphericalCoordinate position = FlightSpec.DepartureAirport.Position;
                FlightSpec.DepartureLocalTime = m_LocalTimeAdapter.GetLocalTime(position.Latitude, position.Longitude, FlightSpec.DepartureTime);
            }
        }

        private void UpdateDestinationAirportLocalTime()
        {
            if (FlightSpec == null || FlightSpec.DestinationAirport == null || FlightSpec.DestinationAirport.Position == null)
            {
                return;
            }
            if (IsLocalTimeEnabled)
            {
                ISphericalCoordinate position = FlightSpec.DestinationAirport.Position;
                FlightSpec.DestintationLocalTime = m_LocalTimeAdapter.GetLocalTime(position.Latitude, position.Longitude, FlightSpec.DepartureTime);
            }
        }

        private void UpdateAlt1LocalTime()
        {
            if (FlightSpec == null || FlightSpec.ALT1 == null || FlightSpec.ALT1.Position == null)
            {
                return;
            }
            if (IsLocalTimeEnabled)
            {
                ISphericalCoordinate position = FlightSpec.ALT1.Position;
                FlightSpec.ALT1LocalTime = m_LocalTimeAdapter.GetLocalTime(position.Latitude, position.Longitude, FlightSpec.DepartureTime);
            }
        }

        private void UpdateAlt2LocalTime()
        {
            if (FlightSpec == null || FlightSpec.ALT2 == null || FlightSpec.ALT2.Position == null)
            {
                return;
            }
            if (IsLocalTimeEnabled)
            {
                ISphericalCoordinate position = FlightSpec.ALT2.Position;
                FlightSpec.ALT2LocalTime = m_LocalTimeAdapter.GetLocalTime(position.Latitude, position.Longitude, FlightSpec.DepartureTime);
            }
        }

        public EFlightSpecification FlightSpec
        {
            get
            {
                return m_FlightSpec;
            }
            // Assigning the same instance returns early, so the handler is never attached twice.
            // The old spec is detached before the swap. OnSetFlightSpec runs before the new
            // handler is attached, so changes made during setup do not reach
            // m_FlightSpec_FlightSpecificationChanged through this subscription. Assigning null
            // only detaches.
            set
            {
                if (m_FlightSpec == value)
                {
                    return;
                }
                if (m_FlightSpec != null)
                {
                    m_FlightSpec.FlightSpecificationChanged -= m_FlightSpec_FlightSpecificationChanged;
                }
                m_FlightSpec = value;
                if (m_FlightSpec != null)
                {
                    OnSetFlightSpec();
                    m_FlightSpec.FlightSpecificationChanged += m_FlightSpec_FlightSpecificationChanged;
                }
            }
        }

        private bool IsFuelPolicySet()
        {
            // Requires m_FlightSpec to be non-null. The method returns true in two cases. The
            // first is a policy other than None combined with company fuel that differs from the
            // mass ASMass.Create() returns. The second is that the flight was already uploaded to
            // CrewBriefing, whatever the fuel state.
            return (m_FlightSpec.FuelPolicy != null && m_FlightSpec.FuelPolicy.PolicyType != FuelLoadPolicyType.None && m_FlightSpec.CompanyFuel != ASMass.Create()) || m_FlightSpec.WasUploadedToCrewbriefing;
        }

        public void BuildFLTNextLegList()
        {
            NextLegFlightListHandler.BuildNextLegSpecification(base.User, FlightSpec);
        }

        public virtual EFlightLog FlightLog
        {
            get
            {
                return m_FlightLog;
            }
            // The order matters: the log is stored through setFlightLog first, and only then is
            // m_State told that the log changed.
            set
            {
                setFlightLog(value);
                m_State.HandleFlightLogChanged();
            }
        }

        /// <summary>
        /// A taxi time is returned only when a trip package exists and both the user settings and
        /// the aircraft have IsITX set. In every other case the result is null, not zero.
        /// </summary>
        public TimeSpan? FlightTaxiTime
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null && UserSettings.IsITX && Aircraft.IsITX)
                {
                    return new TimeSpan?(new TimeSpan((long)(Math.Round(FlightLog.TripPackage.TimePackage.TaxiTime.In<Second>()) * 10000000.0)));
                }
                return null;
            }
        }

        public TimeSpan FlightDestinationTime
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    // Seconds are rounded to a whole number and multiplied by 10,000,000 ticks per
                    // second. For example, 125.4 s rounds to 125 and becomes 1,250,000,000 ticks,
                    // which is 2 min 5 s. Without a log or a trip package the result is
                    // default(TimeSpan).
                    return new TimeSpan((long)(Math.Round(FlightLog.TripPackage.TimePackage.DestinationTime.In<Second>()) * 10000000.0));
                }
                return default;
            }
        }

        public TimeSpan FlightAlternate1Time
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    // The alternate and departure-alternate times use the AsTimeSpan extension
                    // instead of the rounded-tick conversion. When no log or trip package exists,
                    // they return TimeSpan.Zero.
                    return FlightLog.TripPackage.TimePackage.Alternate1Time.AsTimeSpan();
                }
                return TimeSpan.Zero;
            }
        }

        public TimeSpan FlightAlternate2Time
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    return FlightLog.TripPackage.TimePackage.Alternate2Time.AsTimeSpan();
                }
                return TimeSpan.Zero;
            }
        }

        public TimeSpan FlightDepartureAlternateTime
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    return FlightLog.TripPackage.TimePackage.DepartureAlternateTime.AsTimeSpan();
                }
                return TimeSpan.Zero;
            }
        }

        public TimeSpan FlightContingencyTime
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    return new TimeSpan((long)(Math.Round(FlightLog.TripPackage.TimePackage.ContingencyTime.In<Second>()) * 10000000.0));
                }
                return default;
            }
        }

        public TimeSpan FlightFinalReserveTime
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    return new TimeSpan((long)(Math.Round(FlightLog.TripPackage.TimePackage.FinalReservesTime.In<Second>()) * 10000000.0));
                }
                return default;
            }
        }

        public TimeSpan FlightHoldingTime
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    return new TimeSpan((long)(Math.Round(FlightLog.TripPackage.TimePackage.HoldingTime.In<Second>()) * 10000000.0));
                }
                return default;
            }
        }

        public TimeSpan FlightAdditionalTime
        {
            get
            {
                // AdditionalTime is the only time here that gets a null check of its own. A null
                // value yields default instead of throwing.
                if (FlightLog != null && FlightLog.TripPackage != null && FlightLog.TripPackage.TimePackage.AdditionalTime != null)
                {
                    return new TimeSpan((long)(Math.Round(FlightLog.TripPackage.TimePackage.AdditionalTime.In<Second>()) * 10000000.0));
                }
                return default;
            }
        }

        public TimeSpan FlightMinimumRequiredTime
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    return new TimeSpan((long)(Math.Round(FlightLog.TripPackage.TimePackage.MinimumRequiredTime.In<Second>()) * 10000000.0));
                }
                return default;
            }
        }

        public TimeSpan FlightExtraTime
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    return new TimeSpan((long)(Math.Round(FlightLog.TripPackage.TimePackage.ExtraTime.In<Second>()) * 10000000.0));
                }
                return default;
            }
        }

        public TimeSpan FlightActualTime
        {
            get
            {
                if (FlightLog != null && FlightLog.TripPackage != null)
                {
                    return new TimeSpan((long)(Math.Round(FlightLog.TripPackage.TimePackage.ActualTime.In<Second>()) * 10000000.0));
                }
                return default;
            }
        }

        public bool AutoCalculate
        {
            get
            {
                return m_AutoCalculate;
            }
            set
            {
                // The change notification is raised on every assignment, even when the value is
                // unchanged.
                m_AutoCalculate = value;
                NotifyPropertyChanged("AutoCalculate");
            }
        }

        /// <summary>
        /// Both repositories are looked up from ASConfiguration on each read and are not cached
        /// here. The user-specific one is resolved for the controller's current user.
        /// </summary>
        public IGenericManagersRepository GenericManagers
        {
            get
            {
                return ASConfiguration.EApplication.GenericInstance;
            }
        }

        public IUserSpecificManagersRepository UserSpecificManagers
        {
            get
            {
                return ASConfiguration.EApplication.UserInstance(base.User);
            }
        }

        public EAircraftStructureProfile SelectedAircraftConfiguration
        {
            get
            {
                if (AircraftState == null)
                {
                    return null;
                }
                return AircraftState.CurrentConfiguration as EAircraftStructureProfile;
            }
            // Only a real change to the configuration marks the default aircraft configuration as
            // overridden by the user. Reassigning the current value leaves the flag untouched.
            set
            {
                if (AircraftState == null)
                {
                    return;
                }
                if (AircraftState.CurrentConfiguration != value)
                {
                    HasUserOverridenDefaultAircraftConfiguration = true;
                    AircraftState.CurrentConfiguration = value;
                }
            }
        }

        public DateTime DepartureTime
        {
            get
            {
                return FlightSpec.DepartureTime;
            }
            // CheckNAVValidity runs only when the departure time actually changes. Like the
            // getter, the setter requires FlightSpec to be set.
            set
            {
                if (FlightSpec.DepartureTime != value)
                {
                    FlightSpec.DepartureTime = value;
                    CheckNAVValidity();
                }
            }
        }

        public string PDFFlightLogPath
        {
            get;
            set;
        }

        /// <summary>
        /// The method performs its steps in a fixed order. It marks the spec "MAN", runs the
        /// dispatch calculation with performance logging around it, and stops with an error message
        /// if the calculation fails. It then requires a valid user, throwing when validation fails.
        /// After that come the CrewBriefing upload, the AMEXSY upload and the PDF opening, each
        /// only when its flag is set and each timed under the spec's Gufi.
        /// </summary>
        public void DispatchFlight(bool printFlightLog, bool uploadToCrewBriefing, bool uploadToAMEXSY, bool openPDF)
        {
            FlightSpec.AutoManual = "MAN";
            PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.PerformDispatchCalculation, "Perform a dispatch calculation of a flight");
            bool flag = PerformDispatchCalculation();
            PerformanceReportLogger.Stop(FlightSpec.Gufi, PerformanceActionType.PerformDispatchCalculation);
            if (!flag)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Flight has not been dispatched", FlightSpec?.UniqueId);
                return;
            }
            // User validation happens only after a successful calculation. An invalid user
            // therefore throws after the spec has already been recalculated.
            if (!IsUserValid(User))
            {
                throw new Exception("Unable to upload - user is not valid");
            }
            if (uploadToCrewBriefing)
            {
                PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.UploadFlightToCB, "Upload flight via webservice to Crewbriefing");
                UploadFlightToCrewBriefing();
                PerformanceReportLogger.Stop(FlightSpec.Gufi, PerformanceActionType.UploadFlightToCB);
            }
            if (uploadToAMEXSY)
            {
                PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.UploadFlightToAMEXSY, "Uplopad flight via webservice to AMEXSY");
                UploadFlightToAMEXSY();
                PerformanceReportLogger.Stop(FlightSpec.Gufi, PerformanceActionType.UploadFlightToAMEXSY);
            }
            if (openPDF)
            {
                PerformanceReportLogger.Start(FlightSpec.Gufi, PerformanceActionType.OpenFlightLogInExternalPDFReader, "Open FlightLog In External PDFReader");
                OpenFlightLogInExternalPDFReader();
                PerformanceReportLogger.Stop(FlightSpec.Gufi, PerformanceActionType.OpenFlightLogInExternalPDFReader);
            }
        }

        /// <summary>
        /// PerformForceCalculation runs on the thread pool. Every exception is logged and reported
        /// through CInfoErrorController inside the delegate, so the returned Task completes
        /// normally even when the calculation fails.
        /// </summary>
        public Task PerformForceCalculationAsync()
        {
            return Task.Run(delegate ()
            {
                try
                {
                    PerformForceCalculation();
                }
                catch (Exception e)
                {
                    m_log.CriticalError("Unkown error while trying to dispatch calculate flight", e);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Could not dispatch calculate flight due to an unknown error", FlightSpec?.UniqueId);
                }
            });
        }

        /// <summary>
        /// The local IsValid flag is checked first, so an invalid user never triggers a web call.
        /// Otherwise the password is checked against the CrewBriefing web service, and any
        /// non-blank reply counts as valid. The service client is disposed when the check ends.
        /// </summary>
        public bool IsUserValid(IUser user)
        {
            if (!user.IsValid)
            {
                return false;
            }
            using (IPPSToCrewBriefingService pPSToCrewBriefingService = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
            {
                return !string.IsNullOrWhiteSpace(pPSToCrewBriefingService.ValidatePassword(user.UserNameString, user.Password));
            }
        }

        /// <summary>
        /// This method runs on the low-priority thread started by StartPDFGeneration. On success it
        /// stores the new path, then notifies observers and raises the path-changed event, in that
        /// order. Only PDF-generation exceptions are caught: they are wrapped, logged as warnings
        /// and sent as notifications. Any other exception, including the null-log one, is not
        /// caught here.
        /// </summary>
        public void UpdatePDFFlightLog()
        {
            try
            {
                if (FlightLog == null)
                {
                    throw new InvalidOperationException("Can't generate flightlog PDF when flightlog object is null");
                }
                PDFFlightLogPath = m_documentMananger.GeneratePDFFlightLog(FlightLog, FlightSpec);
                this.NotifyObservers(PDFPathChangedEvent, null);
                RaisePDFPathChanged();
            }
            catch (ASFlightPDFGenerationException e)
            {
                ASFlightDataControllerPDFFlightLogException aSFlightDataControllerPDFFlightLogException = new ASFlightDataControllerPDFFlightLogException(e);
                m_log.Warning("Error during PDF generation", aSFlightDataControllerPDFFlightLogException);
                SendExceptionNotification(aSFlightDataControllerPDFFlightLogException);
            }
        }

        public string SignatureFileName
        {
            get
            {
                // Builds "<shared signatures dir>\<user name>.png" for the spec's user and current
                // account. Reading it requires FlightSpec and its User to be set.
                string userNameString = FlightSpec.User.UserNameString;
                ASDirectory sharedDataDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.Signatures, FlightSpec.User.CurrentAccount);
                return string.Format("{0}\\{1}.png", sharedDataDir, userNameString);
            }
        }

        public void StartPDFGeneration()
        {
            // The null-log check runs on the caller's thread, so that error reaches the caller
            // synchronously. The method returns immediately, and PDFFlightLogPath is updated later
            // by the background thread.
            if (FlightLog == null)
            {
                throw new InvalidOperationException("Can't generate PDF flightlog when flightlog object is null");
            }
            new Thread(UpdatePDFFlightLog)
            {
                Name = "PDF FlightLog generator thread",
                Priority = ThreadPriority.Lowest
            }.Start();
        }

        public void OpenFlightLogInExternalPDFReader()
        {
            try
            {
                // Process.Start is given the stored PDF path directly. Any failure to start the
                // reader is logged and reported as a warning instead of being thrown.
                Process.Start(PDFFlightLogPath);
            }
            catch (Exception e)
            {
                string text = "Unable to open external PDF reader";
                m_log.CriticalError(text, e);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, text, FlightSpec?.UniqueId);
            }
        }

        private void UploadFlightToCrewBriefing()
        {
            try
            {
                // A new uploader is created for every upload. The prepare result is kept in
                // m_PrepResult, and the code then takes one of three paths. A failure is reported
                // and logged. A result that needs the user's decision about overwriting a
                // downloaded flight goes to askUserAboutOverwriteDownloadedFlight. Any other
                // result is committed immediately.
                m_CBFlightLogUploader = new PPS8CBFlightlogUploader();
                m_PrepResult = BeginUploadFlightToCrewBriefing();
                if (m_PrepResult.Result == CBUploadResult.Failure)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, m_PrepResult.ErrorDescription, FlightSpec?.UniqueId);
                    m_log.CriticalError(string.Format("An error occurred during upload to CrewBriefing: {0}", m_PrepResult.ErrorDescription));
                }
                else if (m_CBFlightLogUploader.ShouldAskUserAboutOverwriteDownloadedFlight(m_PrepResult))
                {
                    askUserAboutOverwriteDownloadedFlight(m_PrepResult);
                }
                else
                {
                    FinalizeUploadFlightToCrewBriefing(m_PrepResult);
                }
            }
            catch (Exception e)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "An error occurred during upload to CrewBriefing", FlightSpec?.UniqueId);
                m_log.CriticalError("An error occurred during upload to CrewBriefing: {0}", e);
            }
        }

        private CBPrepareUploadFlightlogResult BeginUploadFlightToCrewBriefing()
        {
            // The result starts as a fresh object. CBAddFlightException fills in Failure and an
            // error text. Any other exception returns the object without setting its result fields
            // in this method.
            CBPrepareUploadFlightlogResult cBPrepareUploadFlightlogResult = new CBPrepareUploadFlightlogResult();
            try
            {
                if (FlightLog == null)
                {
                    throw new InvalidOperationException("Can't upload flightlog to CrewBriefing when flightlog object is null");
                }
                if (FlightSpec == null)
                {
                    throw new InvalidOperationException("Can't upload flightlog to CrewBriefing when flightspec object is null");
                }
                // When FMS upload is on, the "$UniqueFMSId$" token in the main log is replaced
                // with a per-user counter from the web service. PDF generation is then restarted
                // so that the PDF is built from the replaced content.
                bool shouldUploadFMS = FlightSpec.ShouldUploadFMS;
                if (shouldUploadFMS && FlightLog.MainLogContent?.MainlogFileContent != null)
                {
                    using (IPPSToCrewBriefingService pPSToCrewBriefingService = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                    {
                        short uniqueFspUploadNumberCounter = pPSToCrewBriefingService.GetUniqueFspUploadNumberCounter(User);
                        FlightLog.MainLogContent.MainlogFileContent = FlightLog.MainLogContent.MainlogFileContent.Replace("$UniqueFMSId$", uniqueFspUploadNumberCounter.ToString());
                    }
                    StartPDFGeneration();
                }
                // The SET data is appended after the FMS token replacement, so the appended text
                // is not scanned for the token.
                if (FlightSpec.ShouldUploadSET && FlightLog.MainLogContent != null && FlightLog.MainLogContent.MainlogFileContent != null)
                {
                    FlightLog.MainLogContent.MainlogFileContent = AppendMainlogContentWithSETData(FlightSpec, FlightLog.MainLogContent.MainlogFileContent);
                }
                // The FMS flag must be set on the uploader before PrepareFlightlogUpload reads the
                // log. The prepared result is then validated, and validatePrepResult throws on any
                // missing part or non-success result.
                m_CBFlightLogUploader.IsFMSUploadEnabled = shouldUploadFMS;
                cBPrepareUploadFlightlogResult = m_CBFlightLogUploader.PrepareFlightlogUpload(FlightLog);
                validatePrepResult(cBPrepareUploadFlightlogResult);
            }
            catch (CBAddFlightException e)
            {
                string text = "An error occurred during upload to CrewBriefing";
                // When the service fault is the inner exception, its validation text from the
                // uploader replaces the generic message returned to the caller.
                if (e.InnerException is FaultException e2)
                {
                    text = m_CBFlightLogUploader.GetCBUploadValidationError(e2);
                }
                m_log.CriticalError($"An error occurred during upload to CrewBriefing. Code:{e.ErrorCode} Message:{e.Message}", e);
                cBPrepareUploadFlightlogResult.Result = CBUploadResult.Failure;
                cBPrepareUploadFlightlogResult.ErrorDescription = text;
                return cBPrepareUploadFlightlogResult;
            }
            catch (Exception e2)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "An error occurred during upload to CrewBriefing.Please see the log file for further information.", FlightSpec?.UniqueId);
                m_log.CriticalError($"An error occurred during upload to CrewBriefing. Code:{"N/A"} Message:{e2.Message}", e2);
                return cBPrepareUploadFlightlogResult;
            }
            return cBPrepareUploadFlightlogResult;
        }

        private string AppendMainlogContentWithSETData(EFlightSpecification flightSpec, string flightLogMainLogContent)
        {
            return MSingleEngineOpsReportGenerator.GenerateSETData(flightSpec, flightLogMainLogContent);
        }

        /// <summary>
        /// Converts a length to an integer through its feet value. Null and values within
        /// double.Epsilon of zero give 0. Values under 1500 are rounded as they are, so 1200.4
        /// gives 1200. Larger values are divided by 100 and rounded, so 35,000 ft gives 350.
        /// </summary>
        private int ConvertToFlightlevelInteger(ASLength flightlevel)
        {
            if (flightlevel == null)
            {
                return 0;
            }
            double num = flightlevel.In(new Feet(), -1);
            if (Math.Abs(num) < double.Epsilon)
            {
                return 0;
            }
            if (num < 1500.0)
            {
                return (int)Math.Round(num, 0);
            }
            return (int)Math.Round(num / 100.0, 0);
        }

        /// <summary>
        /// The checks run from the outside in: the result itself, then MainlogData, then
        /// FlightInfo, and only then the Result flag. Each missing part therefore produces its own
        /// message instead of a null dereference.
        /// </summary>
        private void validatePrepResult(CBPrepareUploadFlightlogResult prepResult)
        {
            if (prepResult == null)
            {
                throw new CBFlightUploadException("Flightlog upload preparation failed - prepResult is null");
            }
            if (prepResult.MainlogData == null)
            {
                throw new CBFlightUploadException("Flightlog upload preparation failed - MainlogData in prepResult is null");
            }
            if (prepResult.MainlogData.FlightInfo == null)
            {
                throw new CBFlightUploadException("Flightlog upload preparation failed - FlightInfo in MainlogData is null");
            }
            if (prepResult.Result != CBUploadResult.Success)
            {
                throw new CBFlightUploadException("Flightlog upload preparation failed - Result not successful");
            }
        }

        private void FinalizeUploadFlightToCrewBriefing(CBPrepareUploadFlightlogResult prepResult)
        {
            try
            {
                // The commit uses the account and main-log data produced by the prepare step. On
                // success the spec is marked as uploaded, observers are notified, and the
                // CrewBriefing id is stored.
                CBUploadFlightlogResult cBUploadFlightlogResult = m_CBFlightLogUploader.CommitFlightlogUpload(prepResult.Account, prepResult.MainlogData);
                if (cBUploadFlightlogResult.Result == CBUploadResult.Success)
                {
                    FlightSpec.WasUploadedToCrewbriefing = true;
                    NotifyPropertyChanged("WasUploadedToCrewbriefing");
                    FlightSpec.CrewBriefingId = cBUploadFlightlogResult.FlightlogIdInt;
                    // With SET upload on, a missing Single Engine Ops PDF path is reported as an
                    // error. Otherwise that PDF is uploaded. Both branches run only after a
                    // successful commit.
                    if (FlightSpec.ShouldUploadSET && string.IsNullOrWhiteSpace(SingleEngineOpsPDFPath))
                    {
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "No Single Engine Ops report found to upload", FlightSpec?.UniqueId);
                    }
                    else if (FlightSpec.ShouldUploadSET)
                    {
                        UploadSingleEngineReportToCrewBriefing(SingleEngineOpsPDFPath);
                    }
                }
                // The upload result is reported whether the commit succeeded or not. A thrown
                // exception skips this report and goes to the catch blocks below.
                NotifyUploadFlightToCrewBriefingResult(cBUploadFlightlogResult);
            }
            catch (FaultException e)
            {
                string cBUploadValidationError = m_CBFlightLogUploader.GetCBUploadValidationError(e);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, cBUploadValidationError, FlightSpec?.UniqueId);
                m_log.CriticalError("An error occurred during upload to CrewBriefing: {0}", e);
            }
            catch (Exception e2)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "An error occurred during upload to CrewBriefing", FlightSpec?.UniqueId);
                m_log.CriticalError("An error occurred during upload to CrewBriefing: {0}", e2);
            }
            try
            {
                // The traylog upload sits in its own try block after the commit handling. It is
                // therefore attempted even when the commit failed or threw.
                m_CBFlightLogUploader.UploadTraylog(FlightLog, true);
            }
            catch (Exception e3)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "An error occurred during Traylog upload", FlightSpec?.UniqueId);
                m_log.CriticalError("An error occurred during Traylog upload: {0}", e3);
            }
        }
    }
}
