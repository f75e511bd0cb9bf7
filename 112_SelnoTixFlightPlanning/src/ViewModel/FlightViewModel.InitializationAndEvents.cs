/*
 * Builds and wires the flight-planning screen's view model. The constructor picks synchronous or
 * asynchronous mode for a threaded flight data controller from an app setting, builds the child
 * view models, preview items, guide, commands and ribbon, and subscribes to the controller's
 * events. It then asks the controller to consider a calculation and marks the flight spec
 * initialized. The event handlers share the _progressItem field to track which calculation owns
 * the progress display: flight data progress yields to single-engine, grid MORA or PDP point
 * progress, and resumes afterwards if the controller is still awaiting a flight calculation.
 * Controller property changes are re-raised on this view model, with extra banner and hover-string
 * notifications when the upload status changes.
 */
using System;
using SelnoTix.UIUtilities.ReclearanceInFlightUserDefinedRouteWaypoints;
using System.ComponentModel;
using System.Configuration;
using System.Windows;
using System.Windows.Controls;

using SelnoTix.Business.Configuration.Model;

using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.FlightDataController.FlightPlanningUseCase;

using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ServiceInterfaces.Entity;


using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;

using SelnoTix.UIUtilities.ASMultiProgressBar;

using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;

using SelnoTix.FlightPlanning.Enums;

using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;

using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Ioc;

using Infrastructure.BaseClasses;

using CommonServiceLocator;

using VB.SelnoTix.MassAndBalance.ViewModel;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {

        #region Construction

        /// <summary>
        /// The steps below run in a fixed order. The controller must exist before
        /// initializeFlightViewModel, because every child view model is built from it. The spec is
        /// flagged initialized only after the first calculation request.
        /// </summary>
        public FlightViewModel(IUserDependentModule flightPlanningModule, EFlightSpecification flightSpec) : base(flightPlanningModule)
        {            
            //SynchronusInicialization is to test Sychronous Initialization
            //When it is false we will use Asynchronous Initialization
            //The Asynchronous Initialization will allow the UI to handle Loading without freeze the UI
            //When we are setting the value to true will be active again.
            string sychronusInicialization = ConfigurationManager.AppSettings["SynchronusInitialization"];

            // A missing setting (null) or any value other than "true" takes the else branch. The
            // comparison ignores case, so "True" or "TRUE" also selects the first branch.
            if (sychronusInicialization != null && sychronusInicialization.Equals("true", StringComparison.InvariantCultureIgnoreCase))
            {
                // The two constructions differ only in the third argument: false here and true in
                // the else branch.
                FlightDataController = new CThreadedFlightDataController(flightSpec, true, false);
            }
            else
            {
                FlightDataController = new CThreadedFlightDataController(flightSpec, true, true);
            }
            //User mode sets the inital flight level as optimal for user dispatched flights
            if (!flightSpec.IsCreatedAsNextLegFlight)
                FlightDataController.HasUserOverridenDefaultAircraftConfiguration = true;
            // Flight rules are applied before the child view models, guide and commands are
            // created from the controller.
            UpdateSelectedFlightRules(flightSpec.FlightRules);
            initializeFlightViewModel();
            // This runs after AddEventHandling inside initializeFlightViewModel. That way, any
            // CalculationStarted or CalculationEnded raised for this request reaches the
            // progress-bar handlers, since C# events are not replayed to later subscribers.
            FlightDataController.ConsiderCalculation(); // calculates flight based on FlightDataController.RouteInformation 
            // set this flag to true so that the ChangeTracker will request necessary 
            // updates on all properties.
            flightSpec.State.IsInitialized = true;
        }

        /// <summary>
        /// Refreshes the flight rules on the routes when the spec's flight rules change. It does
        /// the same work as the alternate-route handler.
        /// </summary>
        private void FlightSpecOnFlightRulesChanged(object sender, EventArgs e)
        {
            RouteViewModel.UpdateFlightRulesOnRoutes();
        }
        #endregion

        #region EventHandling

        /// <summary>
        /// Every subscription added here has a matching removal in RemoveEventHandling. A new
        /// controller event handled here needs both lines, or the controller keeps a reference to
        /// this view model. Handlers use RouteViewModel and the commands, so this runs after those
        /// are created.
        /// </summary>
        private void AddEventHandling()
        {

            FlightDataController.CalculationStarted += FlightDataController_CalculationStarted;
            FlightDataController.CalculationEnded += FlightDataController_CalculationEnded;
            FlightDataController.CalculationError += FlightDataController_CalculationError;
            FlightDataController.SingleEngineOpsCalculationStarted += FlightDataController_SingleEngineOpsCalculationStarted;
            FlightDataController.SingleEngineOpsCalculationEnded += FlightDataController_SingleEngineOpsCalculationEnded;
            FlightDataController.GridMoraCalculationStarted += FlightDataController_GridMoraCalculationStarted;
            FlightDataController.GridMoraCalculationEnded += FlightDataController_GridMoraCalculationEnded;
            FlightDataController.PDPPointCalculationStarted += FlightDataController_PDPPointCalculationStarted;
            FlightDataController.PDPPointCalculationEnded += FlightDataController_PDPPointCalculationEnded;
            FlightDataController.PropertyChanged += FlightDataController_PropertyChanged;
            FlightDataController.FlightLogChanged += FlightDataController_FlightLogChanged;
            FlightDataController.AlternateAirportChanged += FlightDataController_AlternateAirportChanged;
            FlightDataController.AlternateRouteChanged += FlightDataController_AlternateRouteChanged;
            FlightDataController.LaunchAirportInformationAsChildWindow += LaunchAirportInformationAsChildWindow;
            FlightDataController.OnShowPopupChangeFlightLevel += ShowPopupChangeFlightLevel;
        }

        /// <summary>
        /// Each block is null-guarded so this can run whatever state initialization reached. The
        /// controller block mirrors AddEventHandling one for one, and the dispatch block undoes the
        /// subscription made in CreateDispatchViewModel.
        /// </summary>
        private void RemoveEventHandling()
        {
            if (FlightDataController != null)
            {
                FlightDataController.CalculationStarted -= FlightDataController_CalculationStarted;
                FlightDataController.CalculationEnded -= FlightDataController_CalculationEnded;
                FlightDataController.CalculationError -= FlightDataController_CalculationError;
                FlightDataController.SingleEngineOpsCalculationStarted -= FlightDataController_SingleEngineOpsCalculationStarted;
                FlightDataController.SingleEngineOpsCalculationEnded -= FlightDataController_SingleEngineOpsCalculationEnded;
                FlightDataController.GridMoraCalculationStarted -= FlightDataController_GridMoraCalculationStarted;
                FlightDataController.GridMoraCalculationEnded -= FlightDataController_GridMoraCalculationEnded;
                FlightDataController.PDPPointCalculationStarted -= FlightDataController_PDPPointCalculationStarted;
                FlightDataController.PDPPointCalculationEnded -= FlightDataController_PDPPointCalculationEnded;
                FlightDataController.PropertyChanged -= FlightDataController_PropertyChanged;
                FlightDataController.FlightLogChanged -= FlightDataController_FlightLogChanged;
                FlightDataController.AlternateAirportChanged -= FlightDataController_AlternateAirportChanged;
                FlightDataController.AlternateRouteChanged -= FlightDataController_AlternateRouteChanged;
                FlightDataController.LaunchAirportInformationAsChildWindow -= LaunchAirportInformationAsChildWindow;
                FlightDataController.OnShowPopupChangeFlightLevel -= ShowPopupChangeFlightLevel;
            }
            if (DispatchViewModel != null)
            {
                DispatchViewModel.EditATCManuallyClicked -= EditATCManuallyClicked;
            }
            if (RunwayAnalysisViewModel != null)
            {
                if (RunwayAnalysisViewModel != null)
                {
                    RunwayAnalysisViewModel.RWACalculationStarted -= (o, e) => CreateRWATLRCommand.RaiseCanExecuteChanged();
                    RunwayAnalysisViewModel.RWACalculationCompleted -= (o, e) => CreateRWATLRCommand.RaiseCanExecuteChanged();
                }
            }
        }

        /// <summary>
        /// The event does not say which alternate changed, so all three alternate property groups
        /// are re-raised.
        /// </summary>
        private void FlightDataController_AlternateAirportChanged(object sender, EventArgs e)
        {
            RaiseAllAlternate1PropertyChangedEvents();
            RaiseAllAlternate2PropertyChangedEvents();
            RaiseAllTakeOffAlternatePropertyChangedEvents();
        }

        private void FlightDataController_AlternateRouteChanged(object sender, EventArgs e)
        {
            RouteViewModel.UpdateFlightRulesOnRoutes();
        }

        /// <summary>
        /// Only DialogCancel triggers shutdown; any other result leaves the module open.
        /// ShutdownStateNotOk is set before the event is raised, so whoever handles "CloseModule"
        /// already sees the failed state. The module itself travels in Data so the receiver knows
        /// which module to close.
        /// </summary>
        public void CalculationError_GeneralWarningDialogCallBackCommand(UserInteractionResults callBackResult)
        {
            // There was an error while Calculating Flight Data. The only option for the User is to Cancel or Close. 
            // If the User has clicked OK, then the program is to be closed.
            if (callBackResult == UserInteractionResults.DialogCancel)
            {
                ApplicationEvent eventArgs = new ApplicationEvent();
                eventArgs.EventIdentifier = "CloseModule";
                Module.ShutdownStateNotOk = true;
                eventArgs.Data = Module;
                Module.RaiseApplicationEvent(eventArgs);
            }
        }

        /// <summary>
        /// The check is on the current log only. Every FlightLogChanged with a non-null log raises
        /// "FlightLogCreated", and a null log raises nothing.
        /// </summary>
        private void FlightDataController_FlightLogChanged(object sender, EventArgs e)
        {
            // If this is the first Flight Log produced. Raise FirstFlightLog event. 
            // This is to notify the Home Module about a new Flight log produced.
            // It is needed so that the Home Window will enable Open Flight Plan Menu Item.
            if (FlightDataController.FlightLog != null)
            {
                Module.RaiseApplicationEvent(new ApplicationEvent { EventIdentifier = "FlightLogCreated" });
            }
        }

        /// <summary>
        /// The other three calculations take priority. If one of them owns the progress display,
        /// this start is ignored: no bar is started, _progressItem is unchanged and the command is
        /// not refreshed. Otherwise the flight data bar is started, keyed by its id and the
        /// flight's Gufi. The returned bool only decides whether to log, and _progressItem is set
        /// either way.
        /// </summary>
        private void FlightDataController_CalculationStarted(Object sender, EventArgs e)
        {
            if (_progressItem == ProgressItemType.SingleEngineOperationsCalculation)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 received Flight Data Calculation Started with ongoing SINGLE ENGINE OPS");
                // Progress bar for the Single Engine Operations Calculation is ongoing, then we won't interrupt that process
                return;
            }
            if (_progressItem == ProgressItemType.GridMoraCalculation)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 received Flight Data Calculation Started with ongoing GRID MORA");
                // Progress bar for the GridMora Calculation is ongoing, then we won't interrupt that process
                return;
            }
            if (_progressItem == ProgressItemType.PDPPointCalculation)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 received Flight Data Calculation Started with ongoing PDP POINT");
                // Progress bar for the PDP Point Calculation is ongoing, then we won't interrupt that process
                return;
            }
            if (ASLoadHelper.StartManualIndeterminateLoad(_progressBarId_FligtData, _progressBarLabel_FlightData, FlightDataController.FlightSpec.Gufi))
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 PROGRESS BAR STARTED:{_progressBarLabel_FlightData}");
            }
            _progressItem = ProgressItemType.FlightDataCalculation;
            // Re-evaluates the command's CanExecute now that _progressItem has changed, so
            // controls bound to it update.
            CreateRWASinglePointCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// If another flight calculation is queued, the bar stays up and _progressItem stays at
        /// FlightDataCalculation. That avoids a flicker between back-to-back calculations; the bar
        /// ends on the last CalculationEnded.
        /// </summary>
        private void FlightDataController_CalculationEnded(Object sender, EventArgs e)
        {
            // Flight Data Calculation is completed, so End the progress bar
            // until next calculation has a different request to calculate
            // waiting should not let progress bar off
            if (FlightDataController.IsAwaitingFlightCalculation)//Important to set it before the progress bar
            {
                return;
            }
            // Ends the bar for this flight's Gufi, clears _progressItem so a later start is not
            // treated as blocked, and refreshes the command.
            ASLoadHelper.LoadEnded(_progressBarId_FligtData, FlightDataController.FlightSpec.Gufi);
            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 PROGRESS BAR ENDED:{_progressBarLabel_FlightData}");
            _progressItem = ProgressItemType.None;
            CreateRWASinglePointCommand.RaiseCanExecuteChanged();
        }


        /// <summary>
        /// Ends progress the same way as CalculationEnded, including the early return while a
        /// calculation is awaited. A dialog follows only when the args are ShowDialogEventArgs;
        /// plain EventArgs end the progress silently.
        /// </summary>
        private void FlightDataController_CalculationError(Object sender, EventArgs e)
        {
            // Flight Data Calculation is completed, so End the progress bar
            // until next calculation has a different request to calculate
            // waiting should not let progress bar off
            if (FlightDataController.IsAwaitingFlightCalculation)//Important to set it before the progress bar
            {
                return;
            }
            ASLoadHelper.LoadEnded(_progressBarId_FligtData, FlightDataController.FlightSpec.Gufi);
            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 PROGRESS BAR ENDED BY ERROR:{_progressBarLabel_FlightData}");
            _progressItem = ProgressItemType.None;

            if (e is ShowDialogEventArgs)
            {
                // A fresh args object is built for the dialog. From the incoming args only Data is
                // used, formatted into the additional-info template. The Close button's result
                // comes back through CalculationError_GeneralWarningDialogCallBackCommand.
                ShowDialogEventArgs showDialogArgs = new ShowDialogEventArgs();
                showDialogArgs.Title = CALCULATION_ERROR_TITLE;
                showDialogArgs.Message = CALCULATION_ERROR_MESSAGE;
                showDialogArgs.AdditionalInfo = string.Format(CALCULATION_ERROR_ADDITIONALINFO, ((ShowDialogEventArgs)e).Data);
                showDialogArgs.AdditionalInfoIsReadOnly = true;
                showDialogArgs.AdditionalInfoVerScrollBarVisibility = ScrollBarVisibility.Visible;
                showDialogArgs.Width = 450;
                showDialogArgs.Severity = SeverityLevel.ContinueApplicationContinueMethod;
                showDialogArgs.Buttons = GeneralWarningDialogButtons.Close;
                showDialogArgs.CallBack = CalculationError_GeneralWarningDialogCallBackCommand;
                ShowGeneralWarningDialog(showDialogArgs);
            }

        }

        /// <summary>
        /// Takes over the display without checking _progressItem. LoadEnded returns true when the
        /// flight data bar was running, which is logged as an interruption; then this calculation's
        /// own bar is started. Only the flight data bar is ended here, so a running grid MORA or
        /// PDP bar stays up while _progressItem switches to single-engine.
        /// </summary>
        private void FlightDataController_SingleEngineOpsCalculationStarted(Object sender, EventArgs e)
        {
            var isInterruptingProgressBar = ASLoadHelper.LoadEnded(_progressBarId_FligtData, FlightDataController.FlightSpec.Gufi);
            var isStarted = ASLoadHelper.StartManualIndeterminateLoad(_progressBarId_SingleEngineOps, _progressLabel_SingleEngineOps, FlightDataController.FlightSpec.Gufi);
            if (isInterruptingProgressBar)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug(
                                   $"PPS-4350 PROGRESS BAR INTERRUPTED {_progressBarLabel_FlightData} STARTED:{_progressLabel_SingleEngineOps}");
            }
            if (isStarted)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 PROGRESS BAR STARTED:{_progressLabel_SingleEngineOps}");
            }
            _progressItem = ProgressItemType.SingleEngineOperationsCalculation;
        }

        /// <summary>
        /// Ends this bar first, then restores the flight data bar if the controller still awaits a
        /// flight calculation. For example: flight data is running, single-engine starts and ends
        /// that bar, and single-engine ends while a calculation is awaited; the flight data bar is
        /// started again and _progressItem is back at FlightDataCalculation. If nothing is awaited,
        /// _progressItem becomes None.
        /// </summary>
        private void FlightDataController_SingleEngineOpsCalculationEnded(Object sender, EventArgs e)
        {
            // Single Engine Operations Calculation is completed, so End the progress bar
            // until next calculation has a different request to calculate
            ASLoadHelper.LoadEnded(_progressBarId_SingleEngineOps, FlightDataController.FlightSpec.Gufi);
            if (FlightDataController.IsAwaitingFlightCalculation)//Important to set it before the progress bar
            {
                ASLoadHelper.StartManualIndeterminateLoad(_progressBarId_FligtData, _progressBarLabel_FlightData, FlightDataController.FlightSpec.Gufi);
                _progressItem = ProgressItemType.FlightDataCalculation;
            }
            else
            {
                _progressItem = ProgressItemType.None;
            }
            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 PROGRESS BAR ENDED:{_progressLabel_SingleEngineOps}");
        }

        /// <summary>
        /// Same takeover as the single-engine start: the flight data bar is ended (logged as an
        /// interruption if it was running), the grid MORA bar is started and _progressItem records
        /// grid MORA.
        /// </summary>
        private void FlightDataController_GridMoraCalculationStarted(Object sender, EventArgs e)
        {
            var isInterruptingProgressBar = ASLoadHelper.LoadEnded(_progressBarId_FligtData, FlightDataController.FlightSpec.Gufi);
            var isStarted = ASLoadHelper.StartManualIndeterminateLoad(_progressBarId_GridMora, _progressBarLabel_GridMora, FlightDataController.FlightSpec.Gufi);
            if (isInterruptingProgressBar)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug(
                   $"PPS-4350 PROGRESS BAR INTERRUPTED {_progressBarLabel_FlightData} STARTED:{_progressBarLabel_GridMora}");
            }
            if (isStarted)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 PROGRESS BAR STARTED:{_progressBarLabel_GridMora}");
            }
            _progressItem = ProgressItemType.GridMoraCalculation;
        }

        /// <summary>
        /// Same resume logic as the single-engine end. The flight data bar comes back only while a
        /// flight calculation is awaited, otherwise _progressItem is cleared.
        /// </summary>
        private void FlightDataController_GridMoraCalculationEnded(Object sender, EventArgs e)
        {
            // Grid Mora Calculation is completed, so End the progress bar
            // until next calculation has a different request to calculate
            ASLoadHelper.LoadEnded(_progressBarId_GridMora, FlightDataController.FlightSpec.Gufi);
            if (FlightDataController.IsAwaitingFlightCalculation)//Important to set it before the progress bar
            {
                ASLoadHelper.StartManualIndeterminateLoad(_progressBarId_FligtData, _progressBarLabel_FlightData, FlightDataController.FlightSpec.Gufi);
                _progressItem = ProgressItemType.FlightDataCalculation;
            }
            else
            {
                _progressItem = ProgressItemType.None;
            }
            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 PROGRESS BAR ENDED:{_progressBarLabel_GridMora}");
        }

        /// <summary>
        /// Unlike the single-engine and grid MORA starts, this does not end the flight data bar; it
        /// only starts its own bar and takes _progressItem.
        /// </summary>
        private void FlightDataController_PDPPointCalculationStarted(Object sender, EventArgs e)
        {
            if (ASLoadHelper.StartManualIndeterminateLoad(_progressBarId_PDPCalculation, _progressBarLabel_PDPCalculation, FlightDataController.FlightSpec.Gufi))
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 PROGRESS BAR STARTED:{_progressBarLabel_PDPCalculation}");
            }
            _progressItem = ProgressItemType.PDPPointCalculation;
        }

        /// <summary>
        /// Ends the PDP bar. While a flight calculation is awaited, the flight data bar is started
        /// and ownership goes back to FlightDataCalculation; otherwise _progressItem becomes None.
        /// </summary>
        private void FlightDataController_PDPPointCalculationEnded(Object sender, EventArgs e)
        {
            // PDP Point Calculation is completed, so End the progress bar
            // until next calculation has a different request to calculate
            ASLoadHelper.LoadEnded(_progressBarId_PDPCalculation, FlightDataController.FlightSpec.Gufi);
            if (FlightDataController.IsAwaitingFlightCalculation)//Important to set it before the progress bar
            {
                ASLoadHelper.StartManualIndeterminateLoad(_progressBarId_FligtData, _progressBarLabel_FlightData, FlightDataController.FlightSpec.Gufi);
                _progressItem = ProgressItemType.FlightDataCalculation;
            }
            else
            {
                _progressItem = ProgressItemType.None;
            }
            ASLogManager.Instance.GetLogger(GetType()).Debug($"PPS-4350 PROGRESS BAR ENDED:{_progressBarLabel_PDPCalculation}");
        }

        /// <summary>
        /// Every controller property name is re-raised on this view model, so bindings to
        /// same-named properties here refresh. An upload-status change additionally re-raises the
        /// properties that depend on dispatched state before the generic forward.
        /// </summary>
        private void FlightDataController_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e != null && e.PropertyName == "WasUploadedToCrewbriefing")
            {
                // IsDispatchedFlightModule need to be set based-on here because the banner needs to refresh to the Dispatched flight look
                // The banner finds out if it the flight is dispatched or not by reacting to this prop being raised.
                RaisePropertyChanged(() => IsDepartureAirportEnabled);
                RaisePropertyChanged(() => AreUniqueFieldsEnabled);
                RaisePropertyChanged(() => IsDispatchedFlightModule);
                RaiseAllDynamicHoverStringsPropertyChanged();
            }
            RaisePropertyChanged(e.PropertyName);

        }

        /// <summary>
        /// The five label hover strings are re-raised together whenever the dispatched state
        /// changes.
        /// </summary>
        private void RaiseAllDynamicHoverStringsPropertyChanged()
        {
            RaisePropertyChanged(() => FLTNumberLabelHoverString);
            RaisePropertyChanged(() => DateOfFlightLabelHoverString);
            RaisePropertyChanged(() => ScheduledTimeOfDepartureLabelHoverString);
            RaisePropertyChanged(() => DepartureAirportLabelHoverString);
            RaisePropertyChanged(() => DestinationAirportLabelHoverString);
        }
        
        #endregion

        #region Initialization


        /// <summary>
        /// The service locator provider and the two web view model registrations are set up before
        /// any child view model is created.
        /// </summary>
        private void initializeFlightViewModel()
        {
            ServiceLocator.SetLocatorProvider(() => SimpleIoc.Default);
            SimpleIoc.Default.Register<RunwayAnalysis.RunwayAnalysisWebViewModel>();
            SimpleIoc.Default.Register<RiskAssessmentWebViewModel>();

            //Run some initializations
            InitializeViewModels();

            // Built after InitializeViewModels and shares the same controller instance as the
            // children.
            m_FlightPlanningCommonCommands = new FlightPlanningCommonCommands(FlightDataController);

            // Must follow InitializeViewModels, since it reads PreviewItem from the children it
            // created.
            InitializePreviewItems();

            SetTitle();
            // Registers the instances made in InitializeViewModels, such as the dispatch and fuel
            // view models, so it comes after them.
            InitializeGuide();

            InitializeMessages();
            InitializeCommands();
            InitializeRibbon();

            InitializeWindOptionSelector();
            InitializeLoadOptionSelector();

            // Subscribed after commands and child view models exist, because the handlers call
            // RouteViewModel and CreateRWASinglePointCommand.
            AddEventHandling();
            this.SummaryZoomValue = Properties.Settings.Default.SummaryViewZoom;

            this.DispatchViewModel.AutoRefreshPDF = true;
            this.ATCViewModel.AutoRefreshPDF = true;

            // A new view model starts as a standalone draft with the waiting status selected.
            m_DraftFlightSource = DraftFlightSource.StandAlone;
            this.IsStatusWaitingSelected = true;

            // Whether airports below the minimum required runway length appear in lists comes from
            // the per-user feature configuration.
            m_ShouldIncludeBelowMinReqRwyLengthAirportsInList = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(this.user).Features.AirportBelowMinReqRwyLengthVisibleBool;

            // The optimal flight level default is applied only for the use cases the helper
            // selects. Other use cases keep the spec's existing optimization setting.
            if (FlightPlanningUseCaseHelper.ShouldGetFlightLevelOptimizationSetting(FlightDataController.FlightSpec.FlightPlanningUseCase))
            {
                bool isOptimalFlightLevel = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(this.user).Features.OptimumFlDefaultOnBool;
                FlightDataController.FlightSpec.FlightLevelOptimizationSpecification.SetInitialFlightOptimization(isOptimalFlightLevel);
            }

            // The fuel alias labels are taken from the same per-user feature settings.
            FeaturesSettings featuresConfiguration = ConfigurationUtilities.ConfigurationHelper.GetConfiguration(this.user).Features;

            CompanyFuelAlias = featuresConfiguration.CompanyFuelAlias;
            HoldingFuelAlias = featuresConfiguration.HoldingFuelAlias;
            ExtraFuelAlias = featuresConfiguration.ExtraFuelAlias;
        }

        /// <summary>
        /// Order matters here. CreateDispatchViewModel passes m_FlightEnvelopeViewModel, so the
        /// envelope view model is created earlier in this method. The dispatch and runway analysis
        /// view models are built through their factory methods, which add wiring.
        /// </summary>
        private void InitializeViewModels()
        {
            this.BannerViewModel = new BannerViewModel(FlightDataController.FlightSpec.UniqueId);
            // The ATC, default charts, WX, NOTAMS and MEL view models are created only when the
            // controller and its spec exist; otherwise the property is set to null.
            this.ATCViewModel = FlightDataController?.FlightSpec != null ? new ATCInfoViewModel(FlightDataController) : null;
            this.GeneralWarningDialogViewModel = new GeneralWarningDialogViewModel(FlightDataController);
            this.FuelViewModel = new FuelViewModel(FlightDataController);
            this.FlightEnvelopeViewModel = new FlightEnvelopeViewModel(FlightDataController);
            this.RouteViewModel = new RouteViewModel(FlightDataController, this.Module);
            this.ETPETOPSAirportSelectorViewModel = new ETPETOPSAirportSelectorViewModel(FlightDataController);
            // Title changes from the ETP/ETOPS selector are routed to m_SetTitleChanged.
            this.ETPETOPSAirportSelectorViewModel.TitleChanged += m_SetTitleChanged;
            this.DefaultRsChartsViewModel = FlightDataController?.FlightSpec != null ? new DefaultRsChartsViewModel(FlightDataController) : null;
            this.WXViewModel = FlightDataController?.FlightSpec != null ? new WXViewModel(FlightDataController) : null;
            this.NOTAMSViewModel = FlightDataController?.FlightSpec != null ? new NOTAMSViewModel(FlightDataController) : null;
            this.CustWindsViewModel = new CustomizedHistoricalWindsViewModel(FlightDataController);
            this.ReclearanceInFlightUserDefinedRouteWaypointsViewModel = new ReclearanceInFlightUserDefinedRouteWaypointsViewModel(FlightDataController);
            this.MinEquipmentListViewModel = FlightDataController?.FlightSpec != null ? new MinEquipmentListViewModel(FlightDataController) : null;
            this.FlightCrewViewModel = new CrewViewModel(FlightDataController);
            this.MassBalanceViewModel = new MassAndBalanceViewModel(FlightDataController);
            this.RiskAssessmentViewModel = new RiskAssessmentViewModel(FlightDataController);
            this.SingleEngineOpsViewModel = new SingleEngineOpsViewModel(FlightDataController);
            this.MessageLogViewModel = new FlightMessageLogViewModel(FlightDataController);

            this.DispatchViewModel = CreateDispatchViewModel();
            this.RunwayAnalysisViewModel = CreateRunwayAnalysisViewModel();

            AutoGeneratePDFs = true;
        }
        /// <summary>
        /// Each preview item is taken from its child view model, and its UIElement is produced by
        /// invoking that item's GenerateUIElement factory. Being internal, it can also be called
        /// from elsewhere in the assembly.
        /// </summary>
        internal void InitializePreviewItems()
        {
            PreviewItem_Map = this.RouteViewModel.PreviewItem;
            PreviewItem_Map.UIElement = PreviewItem_Map.GenerateUIElement.Invoke();

            PreviewItem_FlightLog = this.DispatchViewModel.PreviewItem;
            PreviewItem_FlightLog.UIElement = this.DispatchViewModel.PreviewItem.GenerateUIElement.Invoke();

            PreviewItem_WX = this.WXViewModel.PreviewItem;
            PreviewItem_WX.UIElement = this.WXViewModel.PreviewItem.GenerateUIElement.Invoke();

            PreviewItem_Notams = this.NOTAMSViewModel.PreviewItem;
            PreviewItem_Notams.UIElement = this.NOTAMSViewModel.PreviewItem.GenerateUIElement.Invoke();

            PreviewItem_DefaultRsCharts = this.DefaultRsChartsViewModel.PreviewItem;
            PreviewItem_DefaultRsCharts.UIElement = this.DefaultRsChartsViewModel.PreviewItem.GenerateUIElement.Invoke();

            PreviewItem_ATC = this.ATCViewModel.PreviewItem;
            PreviewItem_ATC.UIElement = this.ATCViewModel.PreviewItem.GenerateUIElement.Invoke();

            PreviewItem_Envelope = this.FlightEnvelopeViewModel.PreviewItem;
            PreviewItem_Envelope.UIElement = this.FlightEnvelopeViewModel.PreviewItem.GenerateUIElement.Invoke();

            PreviewItem_MEL = this.MinEquipmentListViewModel.PreviewItem;
            PreviewItem_MEL.UIElement = this.MinEquipmentListViewModel.PreviewItem.GenerateUIElement.Invoke();

            PreviewItem_RiskAssessment = this.RiskAssessmentViewModel.PreviewItem;
            PreviewItem_RiskAssessment.UIElement = this.RiskAssessmentViewModel.PreviewItem?.GenerateUIElement.Invoke();

            PreviewItem_SingleEngineOps = this.SingleEngineOpsViewModel.PreviewItem;
            PreviewItem_SingleEngineOps.UIElement = this.SingleEngineOpsViewModel.PreviewItem?.GenerateUIElement.Invoke();

            PreviewItem_FlightMessageLog = this.MessageLogViewModel.PreviewItem;
            PreviewItem_FlightMessageLog.UIElement = this.MessageLogViewModel.PreviewItem?.GenerateUIElement.Invoke();

            PreviewItem_RunwayAnalysis = this.RunwayAnalysisViewModel.PreviewItem;
            PreviewItem_RunwayAnalysis.UIElement = this.RunwayAnalysisViewModel.PreviewItem?.GenerateUIElement.Invoke();
        }

        /// <summary>
        /// Clears the controller's runway-analysis report readiness and closes the current runway
        /// analysis view model through OnClose. It then creates a new one and rebuilds its preview
        /// element, so the preview shows the new instance rather than the closed one.
        /// </summary>
        private void ResetRunwayAnalysis()
        {
            FlightDataController.IsReadyForRWAReport = false;
            if (this.RunwayAnalysisViewModel != null)
            {
                this.RunwayAnalysisViewModel?.OnClose();
                this.RunwayAnalysisViewModel = null;
            }
            this.RunwayAnalysisViewModel = CreateRunwayAnalysisViewModel();
            PreviewItem_RunwayAnalysis = this.RunwayAnalysisViewModel.PreviewItem;
            PreviewItem_RunwayAnalysis.UIElement = this.RunwayAnalysisViewModel.PreviewItem.GenerateUIElement.Invoke();
        }

        /// <summary>
        /// The EditATCManuallyClicked subscription made here is detached in RemoveEventHandling.
        /// </summary>
        private DispatchViewModel CreateDispatchViewModel()
        {
            var vwm = new DispatchViewModel(FlightDataController, m_FlightEnvelopeViewModel, this.Module);
            vwm.EditATCManuallyClicked += EditATCManuallyClicked;
            return vwm;
        }

        /// <summary>
        /// Registers each screen section with the guide. Some are registered as ready instances,
        /// others as getter lambdas so the current property value is read when the guide asks. The
        /// final lambda in each call creates the view, sets its DataContext to the matching child
        /// view model and stores it in the corresponding control property.
        /// </summary>
        private void InitializeGuide()
        {
            this.GuideViewModel = new GuideViewModel(FlightDataController, Module);
            m_guideViewModel.RegisterViewModel(this, GuideItemTypes.FlightPlanning_Flight, null);
            m_guideViewModel.RegisterViewModel(()=>this.RouteViewModel, GuideItemTypes.FlightPlanning_Route, false, () => this.RouteControl = new View.RouteView() { DataContext = this.RouteViewModel });
            m_guideViewModel.RegisterViewModel(()=>this.FlightCrewViewModel, GuideItemTypes.FlightPlanning_Crew, false, () => this.CrewControl = new View.CrewView() { DataContext = this.FlightCrewViewModel });
            m_guideViewModel.RegisterViewModel(m_fuelViewModel, GuideItemTypes.FlightPlanning_Fuel, () => this.FuelControl = new View.FuelView() { DataContext = this.FuelViewModel });
            m_guideViewModel.RegisterViewModel(()=>MassBalanceViewModel, GuideItemTypes.FlightPlanning_MassAndBalance, true, () => this.MassAndBalanceControl = new VB.SelnoTix.MassAndBalance.View.MassAndBalanceView() { DataContext = this.MassBalanceViewModel });
            m_guideViewModel.RegisterViewModel(()=>GetBorderIntersectionViewModel(), GuideItemTypes.FlightPlanning_BorderIntersection, false, () => this.BorderIntersectionControl = GetBorderIntersectionView());
            m_guideViewModel.RegisterViewModel(this.DispatchViewModel, GuideItemTypes.FlightPlanning_FlightLog, () => this.DispatchControl = InitializeDispatchView());
        }
        #endregion

    }
}
