/*
 * Runway analysis view model for the GarneRix provider, built on RunwayAnalysisViewModel. It
 * watches flight log changes and withdraws upload permission for the takeoff and landing report
 * (TLR) when takeoff mass drifts by more than ten pounds from the mass the report was requested
 * with. CreateTLReport sends the request synchronously, then a BackgroundWorker polls for the
 * finished report and stores it on the flight data controller. RWAUploadToCBAllowed and
 * m_IsCalculatingTLR track where that cycle stands. The class also opens the provider's advanced
 * UI or single-point session windows, and Update keeps each session's airport in step with the
 * flight specification.
 */
using System;
using System.ComponentModel;
using System.IO;
using SelnoTix.Controller.DataController;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Adapter;
using SelnoTix.Domain.ASRWAnalysis.Adapter.GarneRix;
using SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using CErrorController;

namespace SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis.GarneRix
{
    public class GarneRixRunwayAnalysisViewModel : RunwayAnalysisViewModel
    {
        /// <summary>
        /// Resolved once in the constructor from the user's manager repository and used for every
        /// TLR request and poll.
        /// </summary>
        private readonly IMRWAnalysisManager r_rwAnalysisManager;

        /// <summary>
        /// True from OnRWACalculationStarted until OnRWACalculationCompleted; while set,
        /// CanExecuteTLRReport returns false.
        /// </summary>
        private bool m_IsCalculatingTLR;
        private const string TLR_LOAD_LABEL = "Preparing Takeoff and Landing Report";
        private readonly ASLog m_Log = ASLogManager.Instance.GetLogger(typeof(GarneRixRunwayAnalysisViewModel));

        /// <summary>
        /// Created anew by each DoAdvancedRWAnalysis call; OnClose closes the latest one.
        /// </summary>
        private GarneRixUIOpenAdapter UIOpenAdapter;

        /// <summary>
        /// Baseline takeoff mass for the current report. It is set by CreateTLReport, or by the
        /// first flight log change seen while a TLR exists.
        /// </summary>
        private ASMass m_TakeoffMass;

        /// <summary>
        /// Subscribes to FlightLogChanged, which OnClose removes again, and starts with uploads
        /// allowed.
        /// </summary>
        public GarneRixRunwayAnalysisViewModel(CFlightDataController parent) : base(parent)
        {
            r_rwAnalysisManager = ((IManagersRepository)ASConfiguration.EApplication.UserInstance(FlightDataController.User))
                .ResolveManager(typeof(IMRWAnalysisManager)) as IMRWAnalysisManager;

            parent.FlightLogChanged += OnEventCheckTakeoffMass;
            RWAUploadToCBAllowed = true;
        }

        /// <summary>
        /// Returns early when there is no flight log or no stored TLR. The first qualifying call
        /// records the baseline mass, and later calls compare against that baseline, which is not
        /// moved by a change.
        /// </summary>
        void OnEventCheckTakeoffMass(object sender, EventArgs e)
        {
            if (FlightDataController == null
                || FlightDataController.FlightLog == null
                || string.IsNullOrWhiteSpace(FlightDataController.RWATLR))
            {
                return;
            }

            var tkoMass = FlightDataController.AircraftTakeOffMass;
            if (m_TakeoffMass == null)
            {
                m_TakeoffMass = tkoMass;
                return;
            }

            var diffInMaxTakeoffMass = tkoMass - m_TakeoffMass;

            // Taking the absolute value of the base value makes a decrease count as much as an
            // increase.
            diffInMaxTakeoffMass.BaseValue = Math.Abs(diffInMaxTakeoffMass.BaseValue);

            var tenPounds = ASMass.Create<Pound>(10.0);
            // Example: baseline 150000 lb and current 150012 lb gives 12 lb, which is above 10, so
            // the report is flagged. Raising FlightLogChanged below re-enters this handler, but
            // RWAUploadToCBAllowed is already false then, so the warning is not repeated.
            if (diffInMaxTakeoffMass > tenPounds && RWAUploadToCBAllowed)
            {
                // The message states the difference rounded to a whole number in the aircraft's
                // own mass unit.
                var unit = FlightDataController.getACMassUnit();
                var diff = Math.Round(diffInMaxTakeoffMass.In(unit)).ToString();
                var massMessage = string.Format("TL Report is not valid - Take Off Mass has changed {0} {1}", diff, unit.Abrevation);
                
                m_Log.Warning(massMessage);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, massMessage, FlightDataController?.FlightSpec?.UniqueId);

                RWAUploadToCBAllowed = false;
                FlightDataController.RaiseFlightLogChangedEvent();
            }
        }

        public override void OnClose()
        {
            if (UIOpenAdapter != null)
            {
                UIOpenAdapter.OnClose();
            }

            if (FlightDataController != null)
            {
                FlightDataController.FlightLogChanged -= OnEventCheckTakeoffMass;
            }

            // Cleanup runs after the adapter is closed and the event handler is removed.
            Cleanup();
        }

        /// <summary>
        /// Runs only when a non-blank TLR is already stored, and re-enables upload for it. Upload
        /// stays enabled even if the method then stops because no departure airport is set.
        /// </summary>
        protected override void LoadRunwayAnalysisData()
        {
            if (FlightDataController.RWATLR == null || string.IsNullOrEmpty(FlightDataController.RWATLR.Trim()))
            {
                return;
            }

            RWAUploadToCBAllowed = true;
            m_Log.Debug("Init: RWAUploadToCBAllowed = true");

            if (FlightDataController.DepartureAirport == null)
            {
                return;
            }

            var adapter = new MRWAWebServiceAdapter();

            var reqeust = new ERWARequest()
            {
                ProviderType = r_rwAnalysisManager.GetProviderType,
                FlightSpec = FlightDataController.FlightSpec,
            };

            var runwayAnalysisStatus = adapter.GetRunwayAnalysisStatus(reqeust);

            // An empty status reply keeps the previous WasCalculatedBeforeCBUploadICAOList instead
            // of clearing it.
            if (runwayAnalysisStatus.Count > 0)
            {
                WasCalculatedBeforeCBUploadICAOList = runwayAnalysisStatus;
            }
            else
            {
                m_Log.DebugFormat("No status information");
            }

            m_Log.DebugFormat("Finish loading status for RW");
        }

        /// <summary>
        /// Every flight phase and session type gets a GarneRix session view model.
        /// </summary>
        protected override RunwayAnalysisSessionViewModel CreateRunwayAnalysisSessionViewModel(
            RunwayAnalysisViewModel runwayAnalysisViewModel, RunwayAnalysisFlightPhase phase, RunwayAnalysisSessionType sessionType)
        {
            return new GarneRixRunwayAnalysisSessionViewModel(runwayAnalysisViewModel, phase, sessionType);
        }

        /// <summary>
        /// Clears the calculating flag and recomputes IsReadyForRWAReport. The flag becomes true
        /// only when both departure and destination airports exist and both of those sessions
        /// succeeded; otherwise it is false.
        /// </summary>
        protected override void OnRWACalculationCompleted()
        {
            m_IsCalculatingTLR = false;

            FlightDataController.IsReadyForRWAReport = false;
            var spec = FlightDataController.FlightSpec;
            if (spec.DepartureAirport != null && spec.DestinationAirport != null)
            {
                if (DepAnalysis.CalculationCompletedSuccessfully && DestAnalysis.CalculationCompletedSuccessfully)
                {
                    FlightDataController.IsReadyForRWAReport = true;
                }
            }

            base.OnRWACalculationCompleted();
        }

        /// <summary>
        /// Returns the GarneRix module flag from the user's license. A missing license, missing
        /// module data or any exception gives false, and an exception is also logged.
        /// </summary>
        protected override bool rwaModuleIsLicensed(CFlightDataController parent)
        {
            try
            {
                var license = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager()
                                   .GetUserLicense(parent.User, true);

                if (license?.LicensedModules != null)
                {
                    return license.LicensedModules.GarneRixRunwayAnalysis;
                }
                return false;
            }
            catch (Exception e)
            {
                s_Log.FatalErrorFormat("An exception occurred while checking RWA license data. '{0}'", e.Message);
                return false;
            }
        }

        protected override bool accountIsLicensedByProvider
        {
            get
            {
                try
                {
                    // An unset cached flag is defaulted to true, so this check passes unless the
                    // flag was already set to false.
                    if (m_AccountIsLicensedByProvider == null)
                    {
                        m_AccountIsLicensedByProvider = true;
                    }

                    return m_AccountIsLicensedByProvider ?? false;
                }
                catch
                {
                    s_Log.Debug("An error occurred while verifying GarneRix license.");
                }

                return false;
            }
        }

        /// <summary>
        /// This override loads no flap settings for this provider.
        /// </summary>
        internal override void LoadFlapSettings(IEAircraft aircraft)
        {
        }

        /// <summary>
        /// Upload is disabled and the baseline mass is taken before the request, so a later mass
        /// change is measured against the mass this report was asked for.
        /// </summary>
        public void CreateTLReport()
        {
            RWAUploadToCBAllowed = false;

            m_TakeoffMass = FlightDataController.AircraftTakeOffMass;

            // A default MetConditions is sent; no session weather is gathered for the TLR request.
            var metConditions = new MetConditions();

            var request = RWARequestFactory.GetTLRRequest(FlightDataController, metConditions, RunwayAnalysisFlightPhase.TakeoffLanding, r_rwAnalysisManager.GetProviderType);
            var result = r_rwAnalysisManager.CalculateTLRRunwayAnalysis(request);

            // A provider message is only reported as a warning, and the method continues to
            // polling.
            if (!string.IsNullOrEmpty(result.Message))
            {
                m_Log.Warning("GarneRix responed with the following messags on request for making TL Report: " + result.Message);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "Runway Analysis: " + result.Message, FlightDataController?.FlightSpec?.UniqueId);
            }

            // An error text is reported and stops the method, so no polling starts and upload
            // stays disabled.
            if (!string.IsNullOrEmpty(result.ErrorText))
            {
                m_Log.Warning("SelnoTix RWA Service responed with the following error on request for making TL Report: " + result.ErrorText);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "Runway Analysis: " + result.ErrorText, FlightDataController?.FlightSpec?.UniqueId);
                return;
            }

            GetReport(request);
        }

        /// <summary>
        /// Collects the weather of all five sessions, opens the provider's own analysis UI and
        /// waits for its response. When the user cancels, nothing is changed.
        /// </summary>
        public void DoAdvancedRWAnalysis()
        {
            UIOpenAdapter = new GarneRixUIOpenAdapter();

            var metConditions = new MetConditions
            {
                TakeOffMetCondition = DepAnalysis.GetSessionMetCondition(),
                LandingMetCondition = DestAnalysis.GetSessionMetCondition(),
                ALT1MetCondition = Alt1Analysis.GetSessionMetCondition(),
                ALT2MetCondition = Alt2Analysis.GetSessionMetCondition(),
                DALTMetCondition = DaltAnalysis.GetSessionMetCondition()
            };

            var request = RWARequestFactory.GetRWARequest(FlightDataController, metConditions, RunwayAnalysisFlightPhase.TakeoffLanding, null);

            var response = UIOpenAdapter.OpenAdvanceGarneRixUI(request);

            if (!response.UserCancelled)
            {
                if (response.MaxTakeoffWeight != null)
                {
                    UpdateTakeOffMassLimit(response.MaxTakeoffWeight);
                }

                if (response.MaxLandingWeight != null)
                {
                    UpdateLandingMassLimit(response.MaxLandingWeight);
                }

                // The ALT1 and ALT2 values from the response go to UpdateLandingMassLimit, each
                // only when ShouldUpdateLandingMassLimit approves it for that alternate.
                if (response.Alt1MaxTakeoffWeight != null && FlightDataController.ShouldUpdateLandingMassLimit("ALT1",response.Alt1MaxTakeoffWeight))
                {
                    UpdateLandingMassLimit(response.Alt1MaxTakeoffWeight);
                }

                if (response.Alt2MaxTakeoffWeight != null && FlightDataController.ShouldUpdateLandingMassLimit("ALT2", response.Alt2MaxTakeoffWeight))
                {
                    UpdateLandingMassLimit(response.Alt2MaxTakeoffWeight);
                }

                if (!string.IsNullOrEmpty(response.Message))
                {
                    m_Log.WarningFormat("Advanced Runway Analysis Message: {0}", response.Message);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "Advanced Runway Analysis: " + response.Message, FlightDataController?.FlightSpec?.UniqueId);
                }

                // The advanced result replaces the per-airport panels. Departure and destination
                // are marked successful so the report can be made, and upload is disabled until a
                // new TLR arrives.
                DepAnalysis.Visible = System.Windows.Visibility.Collapsed;
                DestAnalysis.Visible = System.Windows.Visibility.Collapsed;

                Alt1Analysis.Visible = System.Windows.Visibility.Collapsed;
                Alt2Analysis.Visible = System.Windows.Visibility.Collapsed;

                DaltAnalysis.Visible = System.Windows.Visibility.Collapsed;

                DepAnalysis.CalculationCompletedSuccessfully = true;
                DestAnalysis.CalculationCompletedSuccessfully = true;

                FlightDataController.IsReadyForRWAReport = true;
                RWAUploadToCBAllowed = false;
            }
        }

        /// <summary>
        /// Opens every session that exists and allows selection, but only when the single-point
        /// window is not already visible; a repeated call while it is visible does nothing.
        /// </summary>
        public void DoSinglePointRunwayAnalysis()
        {
            if (!SinglePointWindowVisible)
            {
                SinglePointWindowVisible = true;

                if (DepAnalysis != null && DepAnalysis.CanSelectAnalysis)
                {
                    DepAnalysis.OnOpen();
                }
                if (DestAnalysis != null && DestAnalysis.CanSelectAnalysis)
                {
                    DestAnalysis.OnOpen();
                }
                if (Alt1Analysis != null && Alt1Analysis.CanSelectAnalysis)
                {
                    Alt1Analysis.OnOpen();
                }
                if (Alt2Analysis != null && Alt2Analysis.CanSelectAnalysis)
                {
                    Alt2Analysis.OnOpen();
                }
                if (DaltAnalysis != null && DaltAnalysis.CanSelectAnalysis)
                {
                    DaltAnalysis.OnOpen();
                }
            }
        }

        /// <summary>
        /// Each call creates its own worker and passes the request as its argument. When started
        /// from the UI thread, the completion handler runs back on that thread.
        /// </summary>
        private void GetReport(IERWARequest request)
        {
            var bg = new BackgroundWorker();
            bg.DoWork += bg_DoWork;
            bg.RunWorkerCompleted += bg_RunWorkerCompleted;
            bg.RunWorkerAsync(request);
        }

        /// <summary>
        /// On an error or a null result (time-out, or no usable request), the stored TLR is left as
        /// it was and upload stays disabled.
        /// </summary>
        void bg_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                m_Log.DebugFormat("An exeption occurred in the Backgroundworker while trying to retrieve TLR Report", e.Error);
                return;
            }

            var result = e.Result as IERWAResult;

            if (result == null)
            {
                return;
            }

            // Storing the report and re-enabling upload completes the cycle started by
            // CreateTLReport.
            FlightDataController.RWATLR = result.RWAReport;
            
            RWAUploadToCBAllowed = true;
            m_Log.Debug("Got a TLR. RWAUploadToCBAllowed = true");
        }

        protected override void OnRWACalculationStarted()
        {
            m_IsCalculatingTLR = true;
            base.OnRWACalculationStarted();
        }

        /// <summary>
        /// Polls the manager for the finished report on the worker thread. A missing request
        /// returns before the calculation is marked started, so m_IsCalculatingTLR is not touched.
        /// </summary>
        private void bg_DoWork(object sender, DoWorkEventArgs e)
        {
            var success = false;

            var request = e.Argument as IERWARequest;

            if (request == null)
            {
                return;
            }

            // Shows an indeterminate load indicator for the whole polling period and removes it
            // when the using block ends.
            using (ASLoadHelper.StartIndeterminateLoad(TLR_LOAD_LABEL))
            {
                try
                {
                    OnRWACalculationStarted();
                    // 50 tries with a 12000 ms wait before each gives at most 600000 ms, about ten
                    // minutes, before the time-out warning.
                    var maxTries = 50;

                    for (var tries = 0; tries < maxTries; tries++)
                    {
                        System.Threading.Thread.Sleep(12000);
                        try
                        {
                            // Only the final try, number 49, flags the request as the last client
                            // call.
                            if (tries == maxTries - 1)
                            {
                                request.LastClientCallAfterPooling = true;
                            }
                            var result = r_rwAnalysisManager.GetReport(request);
                            if (!string.IsNullOrEmpty(result.ErrorText))
                            {
                                m_Log.InfoFormat("TLR error: {0}", result.ErrorText);
                            }
                            if (!string.IsNullOrEmpty(result.Message))
                            {
                                m_Log.InfoFormat("TLR message: {0}", result.Message);
                            }
                            // Only a non-empty report ends polling; an error text or message alone
                            // is logged and polling goes on.
                            if (!string.IsNullOrEmpty(result.RWAReport))
                            {
                                e.Result = result;
                                success = true;
                                break;
                            }
                        }
                        catch (Exception ex)
                        {
                            m_Log.DebugFormat("An exeption occurred in the Backgroundworker while trying to retrieve TLR Report", ex);
                        }
                    }

                    if (!success)
                    {
                        m_Log.Warning("Time-out: Waited too long for the TL Report to arrive from GarneRix. Have stopped polling.");
                        const string errorMessage = "Time-out: Waited too long for the TL Report to arrive from GarneRix.";
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, errorMessage, FlightDataController?.FlightSpec?.UniqueId);
                    }
                }
                finally
                {
                    // The finally block clears the calculating flag and recomputes readiness even
                    // when polling fails or throws.
                    OnRWACalculationCompleted();
                }
            }
        }

        /// <summary>
        /// The checks run in order: a flight log, a valid flight and no TLR calculation in progress
        /// are all required. The property then returns true when the controller is ready for a
        /// report, or when a non-blank TLR is already stored.
        /// </summary>
        public bool CanExecuteTLRReport
        {
            get
            {
                if (FlightDataController.FlightLog == null)
                {
                    return false;
                }

                if (!FlightDataController.IsFlightValid())
                {
                    return false;
                }

                if (m_IsCalculatingTLR)
                {
                    return false;
                }

                if (FlightDataController.IsReadyForRWAReport)
                {
                    return true;
                }

                if (FlightDataController.RWATLR == null)
                {
                    return false;
                }

                if (!string.IsNullOrEmpty(FlightDataController.RWATLR.Trim()))
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Requires both departure and destination airports in the flight specification.
        /// </summary>
        public bool CanExecuteAdvancedAnalysis
        {
            get
            {
                var spec = FlightDataController.FlightSpec;
                if (spec.DepartureAirport != null && spec.DestinationAirport != null)
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Uses the same condition as CanExecuteAdvancedAnalysis.
        /// </summary>
        public bool CanExecuteRWASinglePoint
        {
            get
            {
                var spec = FlightDataController.FlightSpec;
                if (spec.DepartureAirport != null && spec.DestinationAirport != null)
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Does nothing while runway analysis is disabled, and prepares the analysis again when the
        /// aircraft has changed. Any exception is logged as critical and not rethrown.
        /// </summary>
        public override void Update(IEFlightSpecification specification)
        {
            try
            {
                if (!RunwayAnalysisEnabled)
                {
                    return;
                }

                s_Log.Debug("In GarneRix RWA update loop");

                if (LastPreparedAircraft != Aircraft)
                {
                    prepairRunwayAnalysis(Aircraft);
                }

                if (DepAnalysis != null)
                {
                    // When both airports exist, the airport is reassigned only if the identifiers
                    // differ. Otherwise it is assigned directly, which clears the session airport
                    // when the specification has none. The same pattern repeats for each session
                    // below.
                    if (specification.DepartureAirport != null && DepAnalysis.Airport != null)
                    {
                        if (DepAnalysis.Airport.Identifier != specification.DepartureAirport.Identifier)
                        {
                            DepAnalysis.Airport = specification.DepartureAirport;
                        }
                    }
                    else
                    {
                        DepAnalysis.Airport = specification.DepartureAirport;
                    }
                }

                if (DestAnalysis != null)
                {
                    if (specification.DestinationAirport != null && DestAnalysis.Airport != null)
                    {
                        if (DestAnalysis.Airport.Identifier != specification.DestinationAirport.Identifier)
                        {
                            DestAnalysis.Airport = specification.DestinationAirport;
                        }
                    }
                    else
                    {
                        DestAnalysis.Airport = specification.DestinationAirport;
                    }
                }

                if (Alt1Analysis != null)
                {
                    if (specification.ALT1 != null && Alt1Analysis.Airport != null)
                    {
                        if (Alt1Analysis.Airport.Identifier != specification.ALT1.Identifier)
                        {
                            Alt1Analysis.Airport = specification.ALT1;
                        }
                    }
                    else
                    {
                        Alt1Analysis.Airport = specification.ALT1;
                    }
                }

                if (Alt2Analysis != null)
                {
                    if (specification.ALT2 != null && Alt2Analysis.Airport != null)
                    {
                        if (Alt2Analysis.Airport.Identifier != specification.ALT2.Identifier)
                        {
                            Alt2Analysis.Airport = specification.ALT2;
                        }
                    }
                    else
                    {
                        Alt2Analysis.Airport = specification.ALT2;
                    }
                }

                if (DaltAnalysis != null)
                {
                    if (specification.DALT != null && DaltAnalysis.Airport != null)
                    {
                        if (DaltAnalysis.Airport.Identifier != specification.DALT.Identifier)
                        {
                            DaltAnalysis.Airport = specification.DALT;
                        }
                    }
                    else
                    {
                        DaltAnalysis.Airport = specification.DALT;
                    }
                }

            }
            catch(Exception ex)
            {
                s_Log.CriticalError("An exception occurred while handling Update event in GarneRix Runway Analysis Module.", ex);
            }

        }
    }
}
