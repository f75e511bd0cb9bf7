/*
 * Part of a threaded flight data controller: it builds the controller's events, flight
 * specification, state object and calculation services, and turns a departure airport choice into
 * follow-up updates. The constructor creates and registers events. BeforeInitialization then
 * creates the flight specification and idle state, and invokeInitialisation creates the delayed
 * accessors that initialiseData fills with the aircraft repository, aircraft list and flight
 * calculator. AfterInitialization finally attaches the transaction controller to the
 * specification. Later specification changes go to the current state object, and the
 * DepartureAirport setter applies runway, flight level, callsign, SID and fuel updates inside one
 * property transaction.
 */
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using CErrorController;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Flight;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Controller.DataController;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Controller.FlightDataController.AmexsyUpload;
using SelnoTix.Controller.FlightDataController.Exceptions;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Controller.FlightDataController.FlightPlanningUseCase;
#pragma warning disable CS0612

namespace SelnoTix.Controller.FlightDataController
{
    public partial class CFlightDataController : CThreadedDataController, IObserver, INotifyPropertyTransactionEnabledObject, IFlightDataController
    {
        #region Fields

        private PPS8CBFlightlogUploader m_CBFlightLogUploader;
        /// <summary>
        /// Plain flags exposed through CompulsaryAltWarningDisplayed and
        /// CompulsaryAltRouteWarningDisplayed; the constructor sets both to false.
        /// </summary>
        private bool m_CompulsaryAltWarningDisplayed;
        private bool m_CompulsaryAltRouteWarningDisplayed;
        /// <summary>
        /// Custom ETOPS circle. SetETOPSCircles replaces it with a fresh zero-distance circle, and
        /// UpdateETOPSCircleCustumSettings only fills it while it is still null.
        /// </summary>
        private IEETOPSCircle m_ETOPSCircleCustom;
        private bool m_autoselectFlightLevel;
        private AirportManager m_AirportManagerInstance;
        private IEAircraftState m_PreviousAircraftState;
        private CBPrepareUploadFlightlogResult m_PrepResult;
        private CAmexsyUploadController m_amexsyUploadController;
        private bool m_AreAircraftMassesWithinLimits;
        /// <summary>
        /// Format string whose {0} placeholder takes the airport; it is a const, so it cannot
        /// change at runtime.
        /// </summary>
        private const string m_UserAirportNotValidMessage = "User airport {0} invalid - Missing FIR Icao code - DataEditor -> USERAPT"; 
        private string _loadSheetFilePath;
        private bool m_KeepMELAdjusted;
        private IEnumerable<IEFuelRule> fuelRules;
        private bool hasUserOverridenFuelPolicy;
        private bool hasUserOverridenEETInATCRemarks;
        private IEFuelPolicyMatcher m_defaultFuelPolicyMatcher;
        private int _ongoingBlockingCalculations;
        /// <summary>
        /// The three delayed accessors are created in invokeInitialisation, filled by SetInstance
        /// in initialiseData and invalidated there when their stage fails.
        /// </summary>
        private CDelayedAccessor<IFlightCalculator> m_FlightCalculator;
        private CDelayedAccessor<IMAircraftRepository> m_AircraftRepository;
        private CDelayedAccessor<ObservableCollection<EAircraft>> m_AircraftList;
        /// <summary>
        /// Created with a fresh Guid in BeforeInitialization and given the transaction controller
        /// in AfterInitialization, so it must not be used before initialization has run.
        /// </summary>
        protected EFlightSpecification m_FlightSpec;
        private EFlightLog m_FlightLog;
        /// <summary>
        /// These four events are created in the constructor and registered there right after
        /// creation.
        /// </summary>
        private ASEvent m_AircraftChangedEvent;
        private ASEvent m_FlightSpecificationChangedEvent;
        private ASEvent m_FlightLogChangedEvent;
        private ASEvent m_InitializeFlightlevelEvent;
        private IEvent m_requestGuideItemValidation;
        private ObservableCollection<EAircraft> m_AdditionalAircraftList;
        private EAircraft m_SelectedAdditionalAircraft;
        private ITransactionController m_Subject;
        /// <summary>
        /// Current controller state. It starts as the idle state from the default factory and
        /// receives every flight specification change that is not suppressed.
        /// </summary>
        protected FlightDataControllerState m_State;
        /// <summary>
        /// initialiseData sets both fields to the same calculator instance.
        /// </summary>
        private IFlightCalculator m_RouteCompareCalculator;
        private IFlightCalculator m_AlternateRouteCalculator;
        private MFlightDocumentManager m_documentMananger;
        private IAirport lastDestinationAirportUsedForStandardAlternate;
        private IAirport lastDestinationAirportUsedForStandardAlternate2;
        private IAirport lastDestinationAirportUsedForAlternate;
        private IAirport lastDestinationAirportUsedForAlternate2;
        /// <summary>
        /// Readonly, so it can only be assigned in the constructor, which does so.
        /// </summary>
        private readonly MapItemCollection m_TemporaryMapItems;
        private bool hasALTN2AsInfoOnlyBeenSet;
        private bool hasDisableETOPS_E_ENT_E_EXTBeenSet;
        private bool hasDisableETPPointsBeenSet;
        private bool hasDisableFuelChecksBeenSet;
        private string m_RouteAnalysisPDFPath;
        private bool m_VerticalOptimizationEnabled;
        private bool m_HasUserOverridenDefaultTaxiFuel;
        private bool m_IsReadyForRWAReport;
        private IUserSettings m_UserSettings;
        private ASLocalTimeAdapter m_LocalTimeAdapter;
        private bool _hasInitialFlightLevelBeenSet;
        private bool m_ShowAllRouteTypes;
        private string m_Selected_DestinationATCRoute;
        private string m_Selected_DestinationATCRouteResult;
        private string m_Selected_Alt1ATCRoute;
        private string m_Selected_Alt1ATCRouteResult;
        private string m_Selected_Alt2ATCRoute;
        private string m_Selected_Alt2ATCRouteResult;
        private string m_Selected_DaltATCRoute;
        private string m_Selected_DaltATCRouteResult;
        private IMGridMoraDataProvider _gridMoraDataProvider;
        private PPSExeCalculationInputDataValidationErrorCode m_LastCriticalMessageCalculationExceptionErrorCode;
        private PPSExeCalculationInputDataValidationErrorCode m_LastCriticalMessageCalculationInputNotValidErrorCode;
        private IMAdditionalAirportInformationManager m_AdditionalAirportInformationManager;

        /// <summary>
        /// Generated once per instance and exposed unchanged through Id.
        /// </summary>
        private readonly Guid id = Guid.NewGuid();
        private readonly object MapVisualisationRoutes_LockObject = new object();
        private Guid m_LastWarningMessageFlightATCItem18NotValidGuid = Guid.Empty;
        private Guid m_LastWarningMessageUserAirportNotValidGuid = Guid.Empty;
        private Guid m_LastWarningMessagePDPGuid = Guid.Empty;
        /// <summary>
        /// These availability flags start as true.
        /// </summary>
        private bool m_atcMarksAvailable = true;
        private bool m_EnRouteAlternatesAvailable = true;
        private bool m_raimSettingsAvailable = true;
        private bool m_SIDSTARAvailabilityAvailable = true;
        private bool m_ViaNotViaAvailable = true;
        private bool m_atcCallsignsAvailable = true;
        /// <summary>
        /// Every non-null departure airport set through DepartureAirport is appended here, with no
        /// duplicate check.
        /// </summary>
        private ObservableCollection<EAirport> m_ADEPList = new ObservableCollection<EAirport>();
        private ObservableCollection<EAirport> m_DESTList = new ObservableCollection<EAirport>();
        private bool m_AutoCalculate = true;
        private bool m_IsStandardAlternatesAvaiable = true;
        private bool m_RWATLRisAvailable = true;
        private bool m_EnrouteTerrainAnalysisAvailable = true;
        private string m_pps8ProgramVersion = string.Empty;
        private bool m_FlightRouteOATValid = true;
        private Guid m_LastWarningMessageOATGuid = Guid.Empty;
        private Guid m_LastWarningMessageNoERAGuid = Guid.Empty;
        private Guid m_LastWarningMessageNAVValidity = Guid.Empty;
        private Guid m_LastWarningMessageTOWLimitGuid = Guid.Empty;
        private Guid m_LastWarningMessageTypeOfAircraftChangedGuid = Guid.Empty;
        private Guid m_LastWarningMessageNavValidSelectedRoutes = Guid.Empty;
        private bool m_ShouldDrawSelectedRoute = true;
        private Guid m_LastMessageFlightFMSNotValidGuid = Guid.Empty;
        private Guid m_LastCriticalMessageCalculationExceptionGuid = Guid.Empty;
        private Guid m_LastCriticalMessageCalculationInputNotValidGuid = Guid.Empty;

        #endregion
        #region Constructor

        /// <summary>
        /// The base constructor gets the user, a fixed true and the async flag. The rest of the
        /// constructor only builds objects; flight specification and calculators come later during
        /// initialization.
        /// </summary>
        public CFlightDataController(IUser user, string pps8programversion, bool asyncInit) : base(user, true, asyncInit)
        {
            MapVisualisationRoutes = new Dictionary<int, EFlightRoute>();
            m_pps8ProgramVersion = pps8programversion;
            m_CompulsaryAltWarningDisplayed = false;
            m_CompulsaryAltRouteWarningDisplayed = false;

            // The events must exist before they are passed to RegisterEvent below.
            m_AircraftChangedEvent = new ASEvent("CFlightDataController::AircraftChanged");
            m_FlightSpecificationChangedEvent = new ASEvent("CFlightDataController::FlightSpecChanged");
            m_FlightLogChangedEvent = new ASEvent("CFlightDataController::FlightLogChanged");
            m_InitializeFlightlevelEvent = new ASEvent("CFlightDataController::InitializeFlightlevel");
            // Stored in a field so the same event object is registered below.
            m_requestGuideItemValidation = RequestGuideItemValidation;

            HasInitialFlightLevelBeenSet = false;

            RegisterEvent(m_FlightSpecificationChangedEvent);
            RegisterEvent(m_FlightLogChangedEvent);
            RegisterEvent(m_InitializeFlightlevelEvent);
            RegisterEvent(m_AircraftChangedEvent);
            RegisterEvent(m_requestGuideItemValidation);


            // On by default, so the DepartureAirport setter computes an initial flight level as
            // soon as departure, destination and aircraft are all known.
            AutoSelectFlightLevel = true;

            // Registers the PDF and print related events as well, so they are handled the same way
            // as the controller's own events.
            RegisterEvent(PDFGenerationFailed);
            RegisterEvent(PDFPathChangedEvent);
            RegisterEvent(FlightLogReadyForPrint);
            RegisterEvent(ATCPDFPathChanged);
            RegisterEvent(RsChartsPDFPathChanged);
            RegisterEvent(NOTAMSPDFPathChanged);
            RegisterEvent(RiskAssessmentPdfPathChanged);
            RegisterEvent(SingleEngineOpsPDFPathChanged);
            RegisterEvent(WXPDFPathChanged);

            // The document manager is tied to the same user that was passed to the base class.
            m_documentMananger = new MFlightDocumentManager(user);
            m_TemporaryMapItems = new MapItemCollection();
            DraftRoutes = new List<DraftRoute>();
            m_LocalTimeAdapter = new ASLocalTimeAdapter();
            // False means specification changes reach m_State through
            // m_FlightSpec_FlightSpecificationChanged.
            DisableMainCalulation = false;
            ShowValidateLocalFlightMissingRouteWarning = false;

        }

        #endregion

        /// <summary>
        /// Stays the same for the controller's whole lifetime.
        /// </summary>
        public Guid Id
        {
            get { return id; }
        }

        protected override void BeforeInitialization()
        {
            // A failure reading user settings is only logged as a warning, so m_UserSettings stays
            // unset and initialization goes on; the properties below that read UserSettings check
            // it for null.
            try
            {
                m_UserSettings = UserSpecificManagers.UserSettings;
            }
            catch (Exception ex)
            {
                m_log.Warning("Error while init user legacy settings", ex);
            }

            // The specification has to exist before initialiseData, because the calculator factory
            // and the ATC, SID/STAR and alternate lookups all take FlightSpec.
            FlightSpec = new EFlightSpecification(User, System.Guid.NewGuid());
            m_Subject = new ASInotifyEnabledTransactionController();

            // The controller starts in the idle state built by the default state factory for this
            // controller.
            m_State = new DefaultFlightDataControllerStateFactory(this).GetIdleState();
            
        }

        protected override void AfterInitialization()
        {
            // The base step runs first, and only then is the transaction controller attached to
            // the specification.
            base.AfterInitialization();
            try
            {
                m_FlightSpec.TransactionController = TransactionController;
               
            }
            catch (Exception ex)
            {
                m_log.Debug("Error setting TransactionController" + Environment.NewLine + ex.ToString());
                // Unlike the settings failure, this one is rethrown after debug logging, so
                // initialization fails.
                throw;
            }
        }

        #region Event Handler

        private void m_FlightSpec_FlightSpecificationChanged(object sender, EventArgs e)
        {
            // A direct cast, so an event argument of any other type throws InvalidCastException
            // here.
            var eventArgs = (ASTransactionEndedEventArgs)e;
            
            // When DisableMainCalulation is set, the change is dropped and the state object never
            // sees it.
            if (!DisableMainCalulation)
            {
                m_State.HandleFlightSpecificationChanged(eventArgs);
            }
        }
       

        #endregion


        /// <summary>
        /// Initializes the aircraft and calculation services
        /// </summary>
        protected override bool invokeInitialisation(bool asyncInit = true)
        {
            // The accessors are created before the base initialisation is invoked, because
            // initialiseData calls SetInstance and Invalidate on them.
            m_FlightCalculator = new CDelayedAccessor<IFlightCalculator>(this);
            m_AircraftList = new CDelayedAccessor<ObservableCollection<EAircraft>>(this);
            m_AircraftRepository = new CDelayedAccessor<IMAircraftRepository>(this);
            
            return base.invokeInitialisation(asyncInit);
        }

        public void SetFuelPolicy(FuelLoadPolicyType type, ASMass massValue)
        {
            // The policy is built from the requested type and mass together with the current
            // specification's company fuel and next-leg fuel, using
            // NextLegFuelPolicySettings.Appropriately. Assigning it replaces any earlier
            // FlightSpec.FuelPolicy.
            var fuelpolicy = EFuelPolicyFactory.CreateFuelPolicy(type, massValue,
                FlightSpec.CompanyFuel,
                NextLegFuelPolicySettings.Appropriately,
                FlightSpec.NextLegFuel);

            FlightSpec.FuelPolicy = fuelpolicy;
        }

        protected override bool initialiseData()
        {
            // Three stages run in order: aircraft data, flight calculator, fuel policies and
            // lookups. Each later stage runs only while success is still true.
            var success = true;

            try
            {
                var repo = CreateAircraftRepository();
                m_AircraftRepository.SetInstance(repo);
                // OfType keeps only EAircraft instances, so repository entries of any other type
                // are left out of the list.
                var aircraftList = new ObservableCollection<EAircraft>(repo.GetAllAircrafts().OfType<EAircraft>());
                aircraftList.Concat(repo.GetAllAircrafts().Select(acInstance => acInstance as EAircraft));
                m_AircraftList.SetInstance(aircraftList);
            }
            catch (ASAircraftDataLoadException exception)
            {
                // An aircraft data load error is only logged and reported as critical. success
                // stays true, so the calculator stage still runs.
                ASLogManager.Instance.GetLogger(typeof(CFlightDataController)).CriticalError($"{ErrorStrings.WARN_ERROR_LOADING_AIRCRAFTS} UniqueId:{this.FlightSpec?.UniqueId}", exception);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Critical, ErrorStrings.WARN_ERROR_LOADING_AIRCRAFTS, this.FlightSpec?.UniqueId);
            }
            catch (Exception ex)
            {
                // Any other error invalidates both aircraft accessors and is rethrown as
                // TypeLoadException, with the original exception as inner exception.
                m_AircraftRepository.Invalidate();
                m_AircraftList.Invalidate();
                success = false;
                throw new TypeLoadException("Unable to initialise aircraft data.", ex);
            }

            if (success)
            {
                //Logic to initialise route calculator
                try
                {
                    // A failure here invalidates the calculator accessor, logs and reports a
                    // critical message, and makes the method return false without running the fuel
                    // policy stage.
                    var flightCalculator = CreateFlightCalculator();

                    m_FlightCalculator.SetInstance(flightCalculator);
                    // Both calculators refer to the same instance, so the handler below is
                    // attached only once when they are the same object.
                    m_RouteCompareCalculator = m_FlightCalculator.Instance;
                    m_AlternateRouteCalculator = m_FlightCalculator.Instance;

                    m_RouteCompareCalculator.RouteCompareEnded += m_RouteCompareCalculator_RouteCompareEnded;
                    if (!ReferenceEquals(m_AlternateRouteCalculator, m_RouteCompareCalculator))
                        m_AlternateRouteCalculator.RouteCompareEnded += m_RouteCompareCalculator_RouteCompareEnded;
                }
                catch (Exception exception)
                {
                    m_FlightCalculator.Invalidate();
                    var calcException = new ASFlightDataControllerException(exception);
                    m_log.CriticalError($"Error while initialising flight data controller", calcException);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Critical, ErrorStrings.CRIT_UNABLE_TO_START_PPS, this.FlightSpec?.UniqueId);
                    success = false;
                }
            }

            if (success)
            {
                try
                {
                    // A fuel policy matcher failure is only a warning. The ATC remarks, SID/STAR
                    // availability and en-route alternate lookups below still run.
                    m_defaultFuelPolicyMatcher = createFuelPolicyMatcher();
                }
                catch (Exception ex)
                {
                    m_log.Warning($"An error occurred while loading fuel policies", ex);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, ErrorStrings.WARN_STANDARD_FUEL_POLICY_LOAD_FAILED, FlightSpec?.UniqueId);
                }
                // These three lookups run only after the aircraft and calculator stages succeeded.
                GetATCRemarks(FlightSpec);
                GetSIDSTARAvailability(FlightSpec);
                GetEnRouteAlternates(FlightSpec);
            }
            return success;
        }

        /// <summary>
        /// Forwards the calculator's RouteCompareEnded to this controller's own subscribers, with
        /// the controller as sender and the original arguments.
        /// </summary>
        private void m_RouteCompareCalculator_RouteCompareEnded(object sender, EventArgs e)
        {
            // Raise the event if we have an subscriber
            EventHandler routeCompareEnded = RouteCompareEnded;
            // The handler is copied to a local first, so a subscriber removed between the null
            // check and the call cannot cause a NullReferenceException.
            if (routeCompareEnded != null)
            {
                routeCompareEnded(this, e);
            }
        }

        /// <summary>
        /// Factory method to create the flight calculator
        /// </summary>
        protected virtual IFlightCalculator CreateFlightCalculator()
        {
            // Virtual so a derived controller can supply another calculator. This one is a PPS
            // calculator bound to the current FlightSpec, which BeforeInitialization has created
            // by now.
            return MFlightCalculatorFactory.Instance.CreateCalculator(FlightCalculatorType.PPS, FlightSpec);
        }


        /// <summary>
        /// Factory method for creatinng the aircraft repository
        /// </summary>
        protected virtual IMAircraftRepository CreateAircraftRepository()
        {
            // The repository location comes from the user's current account.
            return AircraftManager.GetAircraftRepository(MDefaultAircraftLocation.createDefaultAircraftLocation(User.CurrentAccount));
        }

        #region Properties

        public bool CompulsaryAltWarningDisplayed
        {
            get { return m_CompulsaryAltWarningDisplayed; }
            set { m_CompulsaryAltWarningDisplayed = value; }
        }
        public bool CompulsaryAltRouteWarningDisplayed
        {
            get { return m_CompulsaryAltRouteWarningDisplayed; }
            set { m_CompulsaryAltRouteWarningDisplayed = value; }
        }

        public bool UseCompulsaryAlternate
        {
            get
            {
                // False whenever user settings could not be loaded; otherwise it follows the
                // CompulsaryAlternate setting.
                var useCompulsaryAlternate = UserSettings != null && UserSettings.CompulsaryAlternate;

                return useCompulsaryAlternate;
            }
        }

        public bool UseCompulsaryAlternateRoute
        {
            get
            {
                // True if either the user's RouteToAlternate setting or the selected aircraft's
                // flag asks for it; every null along the way counts as false.
                var useCompulsaryAlternateRoute = (UserSettings != null && UserSettings.RouteToAlternate) || (FlightSpec != null && FlightSpec.Aircraft != null && FlightSpec.Aircraft.UseCompulsaryAlternateRoute);
                return useCompulsaryAlternateRoute;
            }
        }

        public bool ShouldPrintAdequatesOnCharts
        {
            get
            {
                // Same either-or rule as UseCompulsaryAlternateRoute: user setting or aircraft
                // flag, with null counting as false.
                var shouldPrintAdequatesOnCharts = (UserSettings != null && UserSettings.ShouldPrintAdequatesOnCharts) || (FlightSpec != null && FlightSpec.Aircraft != null && FlightSpec.Aircraft.ShouldPrintAdequatesOnCharts);
                return shouldPrintAdequatesOnCharts;
            }
        }

        public IEETOPSCircle ETOPSCircleCustom
        {
            get
            {
                return m_ETOPSCircleCustom;
            }
        }

        public void UpdateETOPSCircleCustumSettings()
        {
            // Copies the specification's custom circle only when an aircraft is selected and no
            // custom circle is held yet. An existing value is never overwritten here.
            if (this.Aircraft != null)
            {
                if (m_ETOPSCircleCustom == null)
                {
                    if (FlightSpec.ETOPSCircleCustom != null)
                    {
                       m_ETOPSCircleCustom = FlightSpec.ETOPSCircleCustom;
                    }
                }
            }
        }

        public void SetETOPSCircles(EAircraft aircraft)
        {
            // A null aircraft changes nothing and raises no event.
            if (aircraft != null)
            {
                int key = 0;
                // Clears the specification's custom circle and replaces the structural dictionary,
                // so circles from a previous aircraft do not remain.
                FlightSpec.ETOPSCircleCustom = null;
                FlightSpec.ETOPSCirclesStructual = new Dictionary<int, IEETOPSCircle>();

                foreach (EAircraftETOPSCertification item in aircraft.GetEtopsCertificates())
                {
                    // Runs for each certificate and replaces the field each time. After the loop
                    // it holds one fresh zero-distance circle if there was any certificate; with
                    // none it keeps its previous value.
                    m_ETOPSCircleCustom = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.EETOPSCircle()
                    {
                        TypeOfCircle = TypeOfETOPSCircle.CustomCircle,
                        FlightDistance = ASLength.Create<NauticalMile>(0.00),
                        ShowOnCB = false,
                        ShowOnMap = true
                    };

                    // The key is the certificate's position. Position 0 gives the structural
                    // circle, 1 the engine circle and 2 the minimum circle. Example: four
                    // certificates give keys 0, 1 and 2, and the fourth only resets the custom
                    // circle.
                    if (key == 0)
                    {
                        var extendedOperationsStructualCircle = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.EETOPSCircle()
                        {
                            TypeOfCircle = TypeOfETOPSCircle.StructualCircle,
                            FlightDistance = item.EmergencyFlightDistance,
                            FlightTime = item.EmergencyFlightTime.TimeSpan,
                            ShowOnCB = item.DrawCircleOnCB,
                            ShowOnMap = true
                        };
                        FlightSpec.ETOPSCirclesStructual.Add(key, extendedOperationsStructualCircle);
                    }

                    if (key == 1)
                    {
                        var extendedOperationsEngineCircle = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.EETOPSCircle()
                        {
                            TypeOfCircle = TypeOfETOPSCircle.EngineCircle,
                            FlightDistance = item.EmergencyFlightDistance,
                            FlightTime = item.EmergencyFlightTime.TimeSpan,
                            ShowOnCB = item.DrawCircleOnCB,
                            ShowOnMap = true
                        };
                        FlightSpec.ETOPSCirclesStructual.Add(key, extendedOperationsEngineCircle);
                    }

                    if (key == 2)
                    {
                        var extendedOperationsMinimumCircle = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.EETOPSCircle()
                        {
                            TypeOfCircle = TypeOfETOPSCircle.MinimumCircle,
                            FlightDistance = item.EmergencyFlightDistance,
                            FlightTime = item.EmergencyFlightTime.TimeSpan,
                            ShowOnCB = item.DrawCircleOnCB,
                            ShowOnMap = true
                        };
                        FlightSpec.ETOPSCirclesStructual.Add(key, extendedOperationsMinimumCircle);
                    }

                    key++;
                }

                // Raised for any non-null aircraft, even one with no certificates, where the
                // dictionary is left empty.
                this.RaiseCustomETOPSChangedEvent("SetETOPSCircles");
            }
        }

        /// <summary>Shows the flight's own ETOPS circles again in place of a temporary preview.</summary>
        public void EnableETOPSCircles()
        {
            // Raises the same notification as SetETOPSCircles, with this method's name, and leaves
            // all circle data unchanged.
            this.RaiseCustomETOPSChangedEvent(nameof(EnableETOPSCircles));
        }

        public virtual EAirport DepartureAirport
        {
            // Null when there is no specification or when its airport is not an EAirport.
            get { return FlightSpec?.DepartureAirport as EAirport; }

            set
            {
                // All changes below happen inside one property transaction, which is committed at
                // the end whether or not the airport was accepted.
                using (var tran = ASPropertyAutoTransaction.BeginTransaction(this, nameof(DepartureAirport)))
                {
                    if (value != null && DestinationAirport != null)
                    {
                        // Choosing the current destination as departure turns the value into null.
                        // The null branch below then clears the destination as well, so both
                        // airports end up empty.
                        if (value == DestinationAirport)
                        {
                            value = null; //null when DEP airport is the same as Destination
                        }
                    }

                    // When SetUserAirportNotValidWarning returns true, nothing is changed and only
                    // the transaction is committed.
                    if(!SetUserAirportNotValidWarning(value)){

                        // Runway analysis values and the departure runway are reset only on a real
                        // change, and local times are updated after the new airport is stored.
                        if (FlightSpec.DepartureAirport != value)
                        {
                            ResetRunwayAnalysisValues();
                            DepartureRunway = null;
                            FlightSpec.DepartureAirport = value;
                            //Update Departure airport local times if airport is changed
                            UpdateDepartureAirportLocalTime();
                        }

                        if (value != null)
                        {

                            // Runs even when the same airport is set again, so the list can hold
                            // duplicates.
                            ADEPList.Add(value);
                            SaveToResentDepartureAirports(value);
                            // Any non-null assignment clears the selected route, even when the
                            // airport did not change.
                            SelectedRoute = null;
                            if (this.DepartureAirport != null && this.DestinationAirport != null && this.Aircraft != null && this.AutoSelectFlightLevel)
                            {
                                // The flight level needs both airport positions. If either airport
                                // is not fully loaded, no level is computed.
                                if (this.DepartureAirport.Position != null && this.DestinationAirport.Position != null)//calculate only if both airports info has been loaded
                                {
                                    // The flag is reset before the new automatic level is set.
                                    HasInitialFlightLevelBeenSet = false;
                                    // The MEL specification is updated before the initial flight
                                    // level is computed.
                                    UpdateMelSpecification();
                                    var flightLevel = MFlightLevelCalculator.GetInitialFlightlevel(this.FlightSpec, (IAirport)this.DepartureAirport, (IAirport)this.DestinationAirport, false);
                                    // Marked as automatic, with the level computed from the
                                    // specification and the two airports.
                                    this.FlightSpec.SetFlightLevel(flightLevel, EFlightLevelSource.Automatic);
                                    if(this.FlightSpec.RADFlightLevelLimit != null)
                                    {
                                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, $"RAD Flightlevel Limit encountered. {FlightSpec.RADFlightLevelLimit.DescriptionWithoutChangeStatement}", FlightSpec?.UniqueId);
                                    }
                                }
                            }

                            //Trigger the autoset flight number calculation
                            var callsignSpecification = this.CreateAtcCallSignSpecification();
                            // A callsign is assigned only when the callsign manager has callsigns
                            // for this flight number, departure and time. Whether the flight
                            // number part may change depends on the planning use case.
                            if(!this.ATCCallsignManager.IsATCCallsignsEmpty(callsignSpecification))
                            {
                                var changeFlightNumberRellevantProperty = FlightPlanningUseCaseHelper.ShouldChangeCallsign(this.FlightSpec.FlightPlanningUseCase);
                                this.FlightSpec.ATCCallsign = this.ATCCallsignManager.GetATCCallsign(callsignSpecification,
                                    changeFlightNumberRellevantProperty);
                            }
                        }
                        else
                        {
                            DestinationAirport = null;
                        }

                        // These updates run for a null departure as well, after the destination
                        // has been cleared.
                        AddSidAvailabilitiesForAirport(DepartureAirport);
                        UpdateAptData();
                        UpdateTaxiFuel();
                    }
                    tran.Commit();
                }

            }
        }

        private ATCCallSignSpecification CreateAtcCallSignSpecification()
        {
            // The departure identifier is null when no departure airport is set. The current
            // callsign is passed along with flight number and departure time.
            return new ATCCallSignSpecification(FlightSpec.FLTNumber,
                FlightSpec.DepartureAirport?.Identifier, FlightSpec.DepartureTime, FlightSpec.ATCCallsign);
        }

        private void AddSidAvailabilitiesForAirport(EAirport airport)
        {
            // A new helper is created for each call, and its results are written into FlightSpec
            // for this user and airport.
            SidStarAvailabilityHelper sidStarAvailabilityHelper = new SidStarAvailabilityHelper();
            sidStarAvailabilityHelper.AddSidAvailabilitiesForAirport(this.User, airport, FlightSpec);
        }

        private void AddStarAvailabilitiesForAirport(EAirport airport)
        {
            // Same pattern as the SID method, for the arrival side.
            SidStarAvailabilityHelper sidStarAvailabilityHelper = new SidStarAvailabilityHelper();
            sidStarAvailabilityHelper.AddStarAvailabilitiesForAirport(this.User, airport, FlightSpec);
        }

        #endregion


    }
}
