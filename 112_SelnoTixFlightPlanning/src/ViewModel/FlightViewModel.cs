/*
 * Holds the state of one open flight plan for the user interface: a flight data controller, child
 * view models and views for each planning area, preview items, ribbon groups, relay commands, and
 * assorted selection, search, popup and status fields. Every property here keeps its value in a
 * backing field and assigns through the inherited Set helper, passing the property itself as a
 * lambda expression. The constructor hands the module to the base class, builds a threaded flight
 * data controller from the module's user and program version, sets that controller's flight
 * specification to the flight planning use case, and only then runs the shared initialization
 * routine.
 */
using System;
using SelnoTix.UIUtilities.ReclearanceInFlightUserDefinedRouteWaypoints;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Controls;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using MvvmFoundation.ModuleIntegration;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.FlightPlanning.Enums;
using SelnoTix.FlightPlanning.EventArguments;
using SelnoTix.FlightPlanning.Layout;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.CommandMenu;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.UIUtilities.Route;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public partial class FlightViewModel : ASMainViewModelBase, IDataErrorInfo, IObserver, IGuideEnabledViewModel
    {
        /// <summary>
        /// Declared without an initializer, so it holds the enum's default value until something
        /// assigns it.
        /// </summary>
        ProgressItemType _progressItem;

        /// <summary>
        /// Progress bars are described as pairs of fields: an id naming the bar and a readable
        /// label for the calculation it tracks. This pair covers the flight data calculation, and
        /// the pairs below cover single engine operations, grid MORA and PDP point search. None of
        /// these fields is readonly, so code can reassign them after construction.
        /// </summary>
        private string _progressBarId_FligtData = "flightlogcalc";
        private string _progressBarLabel_FlightData = "Calculating Flight Data";

        private string _progressBarId_SingleEngineOps = "singleEngineOpsCalc";
        private string _progressLabel_SingleEngineOps = "Calculating Single Engine Ops";

        private string _progressBarId_GridMora = "gridMoraCalc";
        private string _progressBarLabel_GridMora = "Calculating Grid Mora";

        private string _progressBarId_PDPCalculation = "pdpPointCalc";
        private string _progressBarLabel_PDPCalculation = "Finding optimal PDP point";

        /// <summary>
        /// Text for a calculation failure: a title, a main message that says the plan will close,
        /// and an extra-info text. The extra-info text contains one {0} placeholder, so it has to
        /// go through a string.Format-style call with at least one argument before it is shown;
        /// formatting it with no arguments throws a FormatException.
        /// </summary>
        private const string CALCULATION_ERROR_TITLE = "System error";
        private const string CALCULATION_ERROR_MESSAGE = "An exception occurred during Flight Plan calculation.\nPlease see “FlightPlanningSystem.log” for more information.\nThis Flight Plan will now close.";
        private const string CALCULATION_ERROR_ADDITIONALINFO = "Please contact technical support and provide them with the following information:\n\n\rSYSTEM ERROR:\n{0}";

        private CFlightDataController _flightDataController;
        /// <summary>
        /// The setter is private, so only this class can replace the controller. The constructor
        /// assigns it before anything else runs, which lets the later initialization read the
        /// controller without a null check.
        /// </summary>
        public CFlightDataController FlightDataController
        {
            get
            {
                return _flightDataController;
            }
            private set
            {
                Set(() => FlightDataController, ref _flightDataController, value);
            }
        }

        private BannerViewModel m_Banner;

        public BannerViewModel BannerViewModel
        {
            get
            {
                return m_Banner;
            }
            set
            {
                Set(() => BannerViewModel, ref m_Banner, value);
            }
        }

        private GuideViewModel m_guideViewModel;

        public GuideViewModel GuideViewModel
        {
            get
            {
                return m_guideViewModel;
            }
            set
            {
                Set(() => GuideViewModel, ref m_guideViewModel, value);
            }
        }

        private RouteViewModel _routeViewModel;
        public RouteViewModel RouteViewModel
        {
            get
            {
                return _routeViewModel;
            }
            set
            {
                Set(() => RouteViewModel, ref _routeViewModel, value);
            }
        }

        /// <summary>
        /// A view instance, not a view model, is held here, so this view model keeps direct
        /// references to some of its controls alongside their view models.
        /// </summary>
        private RouteView m_RouteControl;

        public RouteView RouteControl
        {
            get
            {
                return m_RouteControl;
            }
            set
            {
                Set(() => RouteControl, ref m_RouteControl, value);
            }
        }

        private CrewViewModel m_flightCrewViewModel;

        public CrewViewModel FlightCrewViewModel
        {
            get
            {
                return m_flightCrewViewModel;
            }
            set
            {
                Set(() => FlightCrewViewModel, ref m_flightCrewViewModel, value);
            }
        }

        private DispatchViewModel m_DispatchViewModel;

        public DispatchViewModel DispatchViewModel
        {
            get
            {
                return m_DispatchViewModel;
            }
            set
            {
                Set(() => DispatchViewModel, ref m_DispatchViewModel, value);
            }
        }

        private WXViewModel m_WXViewModel;
        public WXViewModel WXViewModel
        {
            get
            {
                return m_WXViewModel;
            }
            set
            {
                Set(() => WXViewModel, ref m_WXViewModel, value);
            }
        }

        private NOTAMSViewModel m_NOTAMSViewModel;
        public NOTAMSViewModel NOTAMSViewModel
        {
            get
            {
                return m_NOTAMSViewModel;
            }
            set
            {
                Set(() => NOTAMSViewModel, ref m_NOTAMSViewModel, value);
            }
        }

        private DefaultRsChartsViewModel m_DefaultRsChartsViewModel;
        public DefaultRsChartsViewModel DefaultRsChartsViewModel
        {
            get
            {
                return m_DefaultRsChartsViewModel;
            }
            set
            {
                Set(() => DefaultRsChartsViewModel, ref m_DefaultRsChartsViewModel, value);
            }
        }

        private ATCInfoViewModel m_ATCViewModel;
        public ATCInfoViewModel ATCViewModel
        {
            get
            {
                return m_ATCViewModel;
            }
            set
            {
                Set(() => ATCViewModel, ref m_ATCViewModel, value);
            }
        }



        private FuelViewModel m_fuelViewModel;
        public FuelViewModel FuelViewModel
        {
            get
            {
                return m_fuelViewModel;
            }
            set
            {
                Set(() => FuelViewModel, ref m_fuelViewModel, value);
            }
        }

        private FlightEnvelopeViewModel m_FlightEnvelopeViewModel;
        public FlightEnvelopeViewModel FlightEnvelopeViewModel
        {
            get
            {
                return m_FlightEnvelopeViewModel;
            }
            set
            {
                Set(() => FlightEnvelopeViewModel, ref m_FlightEnvelopeViewModel, value);
            }
        }

        private MinEquipmentListViewModel m_MinEquipmentListViewModel;
        public MinEquipmentListViewModel MinEquipmentListViewModel
        {
            get
            {
                return m_MinEquipmentListViewModel;
            }
            set
            {
                Set(() => MinEquipmentListViewModel, ref m_MinEquipmentListViewModel, value);
            }
        }

        private RiskAssessmentViewModel m_RiskAssessmentViewModel;
        public RiskAssessmentViewModel RiskAssessmentViewModel
        {
            get
            {
                return m_RiskAssessmentViewModel;
            }
            set
            {
                Set(() => RiskAssessmentViewModel, ref m_RiskAssessmentViewModel, value);
            }
        }

        private RunwayAnalysisViewModel _runwayAnalysisViewModel;
        public RunwayAnalysisViewModel RunwayAnalysisViewModel
        {
            get
            {
                return _runwayAnalysisViewModel;
            }
            set
            {
                Set(() => RunwayAnalysisViewModel, ref _runwayAnalysisViewModel, value);
            }
        }

        private GeneralWarningDialogViewModel m_GeneralWarningDialogViewModel;
        
        public GeneralWarningDialogViewModel GeneralWarningDialogViewModel
        {
            get
            {
                return m_GeneralWarningDialogViewModel;
            }
            set
            {
                Set(() => GeneralWarningDialogViewModel, ref m_GeneralWarningDialogViewModel, value);
            }
        }

        private CustomizedHistoricalWindsViewModel m_custWindsViewModel;
        /// <summary>
        /// Unlike its sibling view model properties, this one is private and can be read or
        /// replaced only from inside the class, yet it still goes through Set in the same way as
        /// the public ones.
        /// </summary>
        private CustomizedHistoricalWindsViewModel CustWindsViewModel
        {
            get
            {
                return m_custWindsViewModel;
            }
            set
            {
                Set(() => CustWindsViewModel, ref m_custWindsViewModel, value);
            }
        }

        private ETPETOPSAirportSelectorViewModel m_ETPETOPSAirportSelectorViewModel;
        public ETPETOPSAirportSelectorViewModel ETPETOPSAirportSelectorViewModel
        {
            get
            {
                return m_ETPETOPSAirportSelectorViewModel;
            }
            set
            {
                Set(() => ETPETOPSAirportSelectorViewModel, ref m_ETPETOPSAirportSelectorViewModel, value);
            }
        }

        private ReclearanceInFlightUserDefinedRouteWaypointsViewModel m_ReclearanceInFlightUserDefinedRouteWaypointsViewModel;
        public ReclearanceInFlightUserDefinedRouteWaypointsViewModel ReclearanceInFlightUserDefinedRouteWaypointsViewModel
        {
            get
            {
                return m_ReclearanceInFlightUserDefinedRouteWaypointsViewModel;
            }
            set
            {
                Set(() => ReclearanceInFlightUserDefinedRouteWaypointsViewModel, ref m_ReclearanceInFlightUserDefinedRouteWaypointsViewModel, value);
            }
        }

        /// <summary>
        /// Typed as the general UserControl rather than a specific view class, so any control type
        /// can be assigned here. The fuel, dispatch and border intersection controls below use
        /// their concrete view types instead.
        /// </summary>
        private UserControl m_crewControl;

        public UserControl CrewControl
        {
            get
            {
                return m_crewControl;
            }
            set
            {
                Set(() => CrewControl, ref m_crewControl, value);
            }
        }

        private FuelView m_FuelControl;

        public FuelView FuelControl
        {
            get
            {
                return m_FuelControl;
            }
            set
            {
                Set(() => FuelControl, ref m_FuelControl, value);
            }
        }

        /// <summary>
        /// The mass and balance types are written with their full VB.SelnoTix namespace because
        /// none of the using directives above brings that namespace into scope.
        /// </summary>
        private VB.SelnoTix.MassAndBalance.ViewModel.MassAndBalanceViewModel m_massBalanceViewModel;
        public VB.SelnoTix.MassAndBalance.ViewModel.MassAndBalanceViewModel MassBalanceViewModel
        {
            get
            {
                return m_massBalanceViewModel;
            }
            set
            {
                Set(() => MassBalanceViewModel, ref m_massBalanceViewModel, value);
            }
        }

        private VB.SelnoTix.MassAndBalance.View.MassAndBalanceView m_massAndBalanceControl;

        public VB.SelnoTix.MassAndBalance.View.MassAndBalanceView MassAndBalanceControl
        {
            get
            {
                return m_massAndBalanceControl;
            }
            set
            {
                Set(() => MassAndBalanceControl, ref m_massAndBalanceControl, value);
            }
        }

        private BorderIntersectionView _borderIntersectionControl;

        public BorderIntersectionView BorderIntersectionControl
        {
            get
            {
                return _borderIntersectionControl;
            }
            set
            {
                Set(() => BorderIntersectionControl, ref _borderIntersectionControl, value);
            }
        }

        private DispatchView m_DispatchControl;

        public DispatchView DispatchControl
        {
            get
            {
                return m_DispatchControl;
            }
            set
            {
                Set(() => DispatchControl, ref m_DispatchControl, value);
            }
        }

        private SingleEngineOpsViewModel m_SingleEngineOpsViewModel;
        public SingleEngineOpsViewModel SingleEngineOpsViewModel
        {
            get
            {
                return m_SingleEngineOpsViewModel;
            }
            set
            {
                Set(() => SingleEngineOpsViewModel, ref m_SingleEngineOpsViewModel, value);
            }
        }

        private FlightMessageLogViewModel m_MessageLogViewModel;
        public FlightMessageLogViewModel MessageLogViewModel
        {
            get
            {
                return m_MessageLogViewModel;
            }
            set
            {
                Set(() => MessageLogViewModel, ref m_MessageLogViewModel, value);
            }
        }

        private IPreviewItem _previewItem_Map;
        /// <summary>
        /// Gets or sets the value of PreviewItem_Map.
        /// </summary>
        public IPreviewItem PreviewItem_Map
        {
            get { return _previewItem_Map; }
            set { Set(() => this.PreviewItem_Map, ref _previewItem_Map, value); }
        }

        private IPreviewItem _previewItem_FlightLog;
        /// <summary>
        /// Gets or sets the value of PreviewItem_FlightLog.
        /// </summary>
        public IPreviewItem PreviewItem_FlightLog
        {
            get { return _previewItem_FlightLog; }
            set { Set(() => this.PreviewItem_FlightLog, ref _previewItem_FlightLog, value); }
        }

        private IPreviewItem _previewItem_WX;
        /// <summary>
        /// Gets or sets the value of PreviewItem_WX.
        /// </summary>
        public IPreviewItem PreviewItem_WX
        {
            get { return _previewItem_WX; }
            set { Set(() => this.PreviewItem_WX, ref _previewItem_WX, value); }
        }

        private IPreviewItem _previewItem_Notams;
        /// <summary>
        /// Gets or sets the value of PreviewItem_Notams.
        /// </summary>
        public IPreviewItem PreviewItem_Notams
        {
            get { return _previewItem_Notams; }
            set { Set(() => this.PreviewItem_Notams, ref _previewItem_Notams, value); }
        }
        private IPreviewItem _previewItem_DefaultRsCharts;
        /// <summary>
        /// Gets or sets the value of PreviewItem_DefaultRsCharts.
        /// </summary>
        public IPreviewItem PreviewItem_DefaultRsCharts
        {
            get { return _previewItem_DefaultRsCharts; }
            set { Set(() => this.PreviewItem_DefaultRsCharts, ref _previewItem_DefaultRsCharts, value); }
        }

        private IPreviewItem _previewItem_ATC;
        /// <summary>
        /// Gets or sets the value of PreviewItem_ATC.
        /// </summary>
        public IPreviewItem PreviewItem_ATC
        {
            get { return _previewItem_ATC; }
            set { Set(() => this.PreviewItem_ATC, ref _previewItem_ATC, value); }
        }

        private IPreviewItem _previewItem_Envelope;
        /// <summary>
        /// Gets or sets the value of PreviewItem_Envelope.
        /// </summary>
        public IPreviewItem PreviewItem_Envelope
        {
            get { return _previewItem_Envelope; }
            set { Set(() => this.PreviewItem_Envelope, ref _previewItem_Envelope, value); }
        }

        private IPreviewItem _previewItem_MEL;
        /// <summary>
        /// Gets or sets the value of PreviewItem_MEL.
        /// </summary>
        public IPreviewItem PreviewItem_MEL
        {
            get { return _previewItem_MEL; }
            set { Set(() => this.PreviewItem_MEL, ref _previewItem_MEL, value); }
        }

        private IPreviewItem _previewItem_RiskAssessment;
        /// <summary>
        /// Gets or sets the value of PreviewItem_RiskAssessment.
        /// </summary>
        public IPreviewItem PreviewItem_RiskAssessment
        {
            get { return _previewItem_RiskAssessment; }
            set { Set(() => this.PreviewItem_RiskAssessment, ref _previewItem_RiskAssessment, value); }
        }

        private IPreviewItem _previewItem_RunwayAnalysis;
        /// <summary>
        /// Gets or sets the value of PreviewItem_RunwayAnalysis.
        /// </summary>
        public IPreviewItem PreviewItem_RunwayAnalysis
        {
            get { return _previewItem_RunwayAnalysis; }
            set { Set(() => this.PreviewItem_RunwayAnalysis, ref _previewItem_RunwayAnalysis, value); }
        }

        private IPreviewItem _previewItem_SingleEngineOps;
        /// <summary>
        /// Gets or sets the value of PreviewItem_SingleEngineOps.
        /// </summary>
        public IPreviewItem PreviewItem_SingleEngineOps
        {
            get { return _previewItem_SingleEngineOps; }
            set { Set(() => this.PreviewItem_SingleEngineOps, ref _previewItem_SingleEngineOps, value); }
        }

        private IPreviewItem _previewItem_FlightMessageLog;
        /// <summary>
        /// Gets or sets the value of PreviewItem_FlightMessageLog.
        /// </summary>
        public IPreviewItem PreviewItem_FlightMessageLog
        {
            get { return _previewItem_FlightMessageLog; }
            set { Set(() => this.PreviewItem_FlightMessageLog, ref _previewItem_FlightMessageLog, value); }
        }

        /// <summary>
        /// The selected optimum flight level starts as an OptFlightlevel built from 0 rather than
        /// null, so code that reads it before the user chooses a level still gets an object.
        /// </summary>
        private OptFlightlevel m_SelectedOptFL = new OptFlightlevel(0);

        /// <summary>
        /// Popup visibility starts false and the requested level starts at 0. The event-argument
        /// field below stays null until something assigns it.
        /// </summary>
        private bool _popupChangeFlightLevelVisible = false;

        private int _popupChangeFlightLevel_FlightLevelValue = 0;

        private ShowPopupChangeFlightLevel_EventArgs _ShowPopupChangeFlightLevel_arguments;
        private ASDeterminateProgressItem calcLoadItem;
        /// <summary>
        /// Has no initializer, so unlike the two ASMass fields below it is null until assigned.
        /// </summary>
        private ASLength m_AircraftMinRWYL;

        /// <summary>
        /// Both mass fields start as instances from ASMass.Create() rather than null, so they can
        /// be read before any load or cargo value has been set.
        /// </summary>
        private ASMass m_LoadValue = ASMass.Create();
        private ASMass m_LastMaxCargo = ASMass.Create();
        private bool m_TakeOffMassLimitDriftdownVisible = false;


        /// <summary>
        /// A double initialized from the float literal 1f. The value 1 is exact in both types, so
        /// the starting zoom is exactly 1.0 with no rounding.
        /// </summary>
        private double m_SummaryZoomValue = 1f;
        /// <summary>
        /// These include-in-list flags have no initializers and start false, so every extra
        /// category of airports is left out of the lists until a flag is set.
        /// </summary>
        private bool m_ShouldIncludeBelowMinReqRwyLengthAirportsInList;
        private bool m_ShouldIncludeVFRAirportsInADEPList;
        private bool m_ShouldIncludeVFRAirportsInDESTList;
        private bool m_ShouldIncludeVFRAirportsInALT1List;
        private bool m_ShouldIncludeVFRAirportsInALT2List;
        private bool m_ShouldIncludeVFRAirportsInDALTList;

        private AirportWeatherManager m_AirportWeatherManagerInstance;
        /// <summary>
        /// The explicit null matches the default for a reference field, so no decision point is
        /// selected at start.
        /// </summary>
        private IRoutePointViewItem m_ReclearanceInFlightSelectedDecisionPoint = null;
        private ObservableCollection<EAircraftStructureProfile> aircraftConfigurationList;

        private int _cbFlightLevel = 0;

        private string m_ADEPSearchString = "";
        private string m_DESTSearchString = "";
        private string m_ALT1SearchString = "";
        private string m_ALT2SearchString = "";
        private string m_DALTSearchString = "";

        /// <summary>
        /// The five airport lists start as empty collections, so code can add to them or bind to
        /// them without a null check.
        /// </summary>
        private ObservableCollection<NewAirportDisplayItem> m_alt1Airports = new ObservableCollection<NewAirportDisplayItem>();
        private ObservableCollection<NewAirportDisplayItem> m_adepairports = new ObservableCollection<NewAirportDisplayItem>();
        private ObservableCollection<NewAirportDisplayItem> m_destairports = new ObservableCollection<NewAirportDisplayItem>();
        private ObservableCollection<NewAirportDisplayItem> m_alt2airports = new ObservableCollection<NewAirportDisplayItem>();
        private ObservableCollection<NewAirportDisplayItem> m_daltairports = new ObservableCollection<NewAirportDisplayItem>();

        /// <summary>
        /// Unlike the airport lists above, the optimum flight level collection starts null, so code
        /// has to assign it or check it for null before use.
        /// </summary>
        private ObservableCollection<OptFlightlevel> m_OptFlightLevels = null;

        private string m_ALT1RunwaySearchString = "";
        private string m_ALT2RunwaySearchString = "";
        private string m_DALTRunwaySearchString = "";

        private bool m_FLSelectorIsEnabled;

        /// <summary>
        /// Both list strings start null, so code that reads them has to handle null before any
        /// value is assigned.
        /// </summary>
        private string _ACMList = null;

        private string _CAList = null;

        private bool _showCrewPopup = false;

        private bool m_IsWindWarningVisible;
        private string m_WindWarningContent;
        private string m_DraftFlightNote;
        private string m_AppliedDraftFlightNote;
        private ImageSource m_StatusMenuButtonImage;
        /// <summary>
        /// The draft status defaults to waiting. The three selection flags below are separate
        /// fields that all start false, and nothing in this declaration ties them to the status
        /// value, so any code that needs them to match the status has to set them itself.
        /// </summary>
        private DraftFlightStatus m_SelectedDraftFlightStatus = DraftFlightStatus.STATUS_WAITING;
        /// <summary>
        /// The status-to-icon dictionary has no initializer and stays null until something builds
        /// it, so lookups before then would throw.
        /// </summary>
        private Dictionary<DraftFlightStatus, System.Windows.Media.ImageSource> m_DraftFlightStatusIcons;
        private bool m_IsStatusReadySelected = false;
        private bool m_IsStatusWaitingSelected = false;
        private bool m_IsStatusNotReadySelected = false;
        private bool m_CanApplyDraftNote;
        private UserControl basicFlightDataView;
        private BorderIntersectionViewModel m_borderIntersectionViewModel;
        private bool m_isCalcInProgress;
        private FlightPlanningCommonCommands m_FlightPlanningCommonCommands;
        private bool m_AutoUpdatePDF;
        private DraftFlightSource m_DraftFlightSource;
        private string m_DraftFlightSourcePath;
        /// <summary>
        /// Readonly only fixes which collection instance the field refers to; items can still be
        /// added to or removed from that collection.
        /// </summary>
        private readonly ObservableCollection<MenuTab> _ribs = new ObservableCollection<MenuTab>();

        private ASRibbonContextPageGroup m_mainGroup;
        private ASRibbonContextPageGroup m_RouteRibbonGroup;
        private ASRibbonContextPageGroup m_BorderIntersectionRibbonGroup;
        private ASRibbonContextPageGroup m_DispatchRibbonGroup;
        private ARibbonGroup m_FlightPlanDataGroup;
        private ARibbonGroup m_ChartsDataGroup;
        private ObservableCollection<IRoutePointViewItem> m_ReclearanceInFlightUserDefinedRoutePoints;
        private ObservableCollection<GuideItem> _guideItems = new ObservableCollection<GuideItem>();
        /// <summary>
        /// A private constant id and name pair declared next to the reclearance route-point fields.
        /// Being const, each is a single fixed value for every reference to it inside the class.
        /// </summary>
        private const string ReclearanceInFlightUDWPPointId = "UDWP";
        private const string ReclearanceInFlightUDWPName = "Userdefined";
        private Guid m_LastWarningMessageWindNotValidGuid = Guid.Empty;
        private FlightRulesType m_FlightRuleType;
        private MvvmModuleWrapperView _mvvmFoundationChildWindow;
        private bool _isMvvmFoundationChildWindowOpen;
        private UserControl _popupLayoutChildWindowControl;

        /// <summary>
        /// The two layout popup view models and the open flag have no initializers, so they are
        /// null or false until assigned.
        /// </summary>
        private PopupLoadLayoutViewModel popupLoadViewModel;
        private bool _isPopupLayoutChildWindowOpen;
        private PopupSaveLayoutViewModel popupSaveLayoutViewModel;
        /// <summary>
        /// None of the relay command fields is created in this declaration, so each is null until
        /// something assigns it.
        /// </summary>
        private RelayCommand<EAirport> launchAirportInfoCommand;
        private RelayCommand m_LaunchEropsEtopsAltsCommand;
        private RelayCommand m_LaunchPDPPlanningCommand;
        private RelayCommand m_LaunchRiskAssessmentCommand;
        private RelayCommand m_UpdatePDFDocumentsCommand;
        private RelayCommand m_CreateNextLegCommand;
        private RelayCommand m_CreateRWASinglePointCommand;
        private RelayCommand m_CreateRWATLRCommand;
        private RelayCommand m_CreateAdvancedRWACommand;

        private RelayCommand<int> m_SetSummaryZoomValueCommand;
        private ILayoutHandler _layoutHandler;
        private ObservableCollection<ASRibbonContextPageGroup> _ribbonItems;

        /// <summary>
        /// The base constructor receives the module first. The body then runs three steps in a
        /// fixed order: create the controller, set its use case, and initialize.
        /// </summary>
        public FlightViewModel(IUserDependentModule module) : base(module)
        {
            // Builds the threaded controller variant from the module's associated user and program
            // version, with two literal boolean arguments, and stores it through the private
            // setter's Set call.
            this.FlightDataController = new CThreadedFlightDataController(module.AssociatedUser, module.ModuleSpecification.PPS8ProgramVersion, true, false);
            
            // Has to come after the assignment above: it reads FlightDataController, which is null
            // until that line runs, so moving it earlier would throw a NullReferenceException.
            this.FlightDataController.FlightSpec.FlightPlanningUseCase = EFlightPlanningUseCase.FLIGHT_PLANNING;
            // Runs last, so the initialization sees a controller that already has its use case set
            // to flight planning.
            initializeFlightViewModel();

        }
    }
}
