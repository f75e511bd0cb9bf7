/*
 * Backs a WPF flight list that loads each selected account's flights, filters them by departure
 * period and opens, clones, reclears or sends them to manual ATC editing. Reading Items drives
 * loading: while m_Source is null it starts a BackgroundWorker that queries four remote sources in
 * parallel and merges them per user, and the worker's completion re-raises Items so the getter
 * filters m_Source into a new view. The flight actions convert a FlightItem through ToFlightSpec
 * and pass the result on with Module.RaiseApplicationEvent. A one-time background setup adds a
 * timer that refreshes route-optimization notifications.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Data;
using Telerik.Windows.Data;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Threading;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightTaxi;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.RouteOptimization.Mediator;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.LogIn;
using SelnoTix.UIUtilities.ASConfirmationDialog;
using SelnoTix.UIUtilities.ASReclearanceStatusDialog;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using CErrorController;
using ConfigurationUtilities;
using Infrastructure;
using Infrastructure.BaseClasses;
using TelemetryController;
using Timer = System.Timers.Timer;
using ASConfiguration;
using System.Configuration;
using System.Windows.Media;
using System.Diagnostics;

namespace SelnoTix.FlightList
{
    /// <summary>
    /// Lives as long as its module view. OnClose and Dispose both tear down the workers, timer and
    /// collection view, and OnClose also unhooks the worker handlers and clears the bindings on the
    /// module's content.
    /// </summary>
    public class FlightListViewModel : ASMainViewModelBase, IDisposable 
    {

        private RelayCommand<FlightItem> m_CreateReClearenceInFlightCommand;
        /// <summary>
        /// The command is built on first read and cached in the field, and OnClose nulls the field
        /// so a later read builds a new one. Its CanExecute only rejects a null item, and the
        /// SelectedItem setter raises CanExecuteChanged so controls bound to it query it again.
        /// </summary>
        public RelayCommand<FlightItem> CreateReClearenceInFlightCommand
        {
            get
            {
                if (m_CreateReClearenceInFlightCommand == null)
                    m_CreateReClearenceInFlightCommand = new RelayCommand<FlightItem>(f => RaiseCreateReClearenceInFlightEvent(f), f => CreateReClearenceInFlightCommand_CanExecute(f));

                return m_CreateReClearenceInFlightCommand;
            }
        }

        private bool CreateReClearenceInFlightCommand_CanExecute(FlightItem flightItem)
        {
            return flightItem != null;
        }

        /// <summary>
        /// Opens the reclearance-in-flight dialog for a list item. The flight is first read into a
        /// full specification with ToFlightSpec, which is stored on the shared
        /// flightDataController, and ShowReclearanceStatus then derives a second specification from
        /// it for the dialog. The user's confirmation in the dialog goes to
        /// EditReclearanceInFlight, not back here.
        /// </summary>
        private void RaiseCreateReClearenceInFlightEvent(FlightItem item)
        {
            // The wait cursor lasts until the using block ends, which covers the early return
            // after the aircraft check and the catch path as well.
            using (new WindowWaitCursor())
            {
                if (item != null)
                {                    
                    // GetAircraft returns null both when the item's user has no registered
                    // aircraft repository and when that repository does not know the aircraft id;
                    // in either case nothing further is built.
                    if (GetAircraft(item) == null)
                    {
                        MessageBox.Show("Unable to open flight: Aircraft used in flight was not found!", "Error opening flight", MessageBoxButton.OK, MessageBoxImage.Warning);
                        return;
                    }

                    try
                    {
                        EFlightSpecification flightSpecification = null;
                        flightSpecification = ToFlightSpec(item);
                        flightSpecification.ApplicationVersion = Module.ModuleSpecification.PPS8ProgramVersion;

                        // flightDataController is shared with confirmDialog_Confirmed: the first
                        // action to run constructs it with the specification, and later actions
                        // only swap its FlightSpec.
                        if (flightDataController == null)
                        {
                            flightDataController = new CThreadedFlightDataController(flightSpecification, false, false);
                        }
                        else
                        {
                            flightDataController.FlightSpec = flightSpecification;
                        }


                        // Source holds the localized source-type string the list item was created
                        // with, so crew-briefing flights are recognised by comparing against that
                        // same resource string.
                        if (item.Source == Strings.FlightListView_TypeFilter_TypeName_CrewBriefing)
                        {
                            flightSpecification.WasUploadedToCrewbriefing = true;
                        }
                        
                        // The list item listens for changes on the specification read here; the
                        // dialog itself is given the separate specification that
                        // ShowReclearanceStatus derives from it.
                        flightSpecification.FlightSpecificationChanged += item.FlightSpecificationChanged;

                        ShowReclearanceStatus(flightSpecification);
                    }
                    catch (Exception exc)
                    {
                        m_Log.CriticalError(Strings.Error_creating_reclearance_caption, exc);

                        var error = Strings.Error_creating_reclearance_text;
                        // Exceptions from ToFlightSpec carry an 'ErrorCode: n' line followed by an
                        // 'ErrorString: s' line; when the marker is present, everything from
                        // 'ErrorCode' onward is appended to the localized text. A message ending
                        // in 'ErrorCode: 12' and 'ErrorString: bad level' therefore shows the
                        // localized text, a line break and those two lines. Messages without the
                        // marker show only the localized text.
                        if (exc.Message.IndexOf("ErrorCode:", StringComparison.InvariantCultureIgnoreCase) >= 0)
                            error += Environment.NewLine + exc.Message.Substring(exc.Message.IndexOf("ErrorCode", StringComparison.InvariantCultureIgnoreCase));

                        MessageBox.Show(error, Strings.Error_creating_reclearance_caption, MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                }
            }
        }

        /// <summary>
        /// Performs the account login started by the UserFilter setter, which installs
        /// SetUserFilter as the callback to run after a successful login.
        /// </summary>
        public LogInViewModel LogInViewModel { get; private set; }

        private bool _isCommercialFlightNumberVisible;
        /// <summary>
        /// Initialised from the features configuration in the constructor; MvvmLight's Set raises
        /// PropertyChanged only when the new value differs from the stored one.
        /// </summary>
        public bool IsCommercialFlightNumberVisible
        {
            get
            {
                return _isCommercialFlightNumberVisible;
            }
            set
            {
                Set(() => IsCommercialFlightNumberVisible, ref _isCommercialFlightNumberVisible, value);
            }
        }

        /// <summary>
        /// Both URF visibility flags and URFIdFieldName are assigned only in the constructor, from
        /// the features configuration.
        /// </summary>
        public bool IsURFMilitaryIdVisible
        {
            get { return m_URFMilitaryIdVisible; }
        }

        public bool IsURFIdVisible
        {
            get { return m_URFIdVisible; }
        }

        // The unique names of the grid columns whose visibility the view forces (FlightListView.OverwriteColumnVisibility).
        public string URFIdUniqueName => nameof(URFIdUniqueName);

        /// <summary>
        /// Each of these unique-name properties returns its own name through nameof, so the column
        /// unique name is the literal property name, for example "MilitaryIdUniqueName".
        /// </summary>
        public string MilitaryIdUniqueName => nameof(MilitaryIdUniqueName);

        public string CommercialFlightNumberUniqueName => nameof(CommercialFlightNumberUniqueName);

        public string URFIdFieldName
        {
            get { return m_URFIdFieldName; }
        }

        /// <summary>
        /// Get-only properties assigned once in the constructor from the features configuration.
        /// </summary>
        public bool CompanyFuelVisible { get; }

        /// <summary>
        /// Holds the configured alias with ": " appended, so an alias of "Extra" is exposed as
        /// "Extra: ", ready to prefix a value.
        /// </summary>
        public string CompanyFuelAlias { get; }


        private ReclearanceStatusDialogViewModel m_ReclearanceStatusDialogViewModel;
        /// <summary>
        /// The setter raises PropertyChanged on every assignment without comparing values;
        /// ShowReclearanceStatus assigns a new dialog model each time the command runs, and this
        /// notification is how the view picks up that new dialog.
        /// </summary>
        public ReclearanceStatusDialogViewModel ReclearanceStatusDialogViewModel
        {
            get
            {
                return m_ReclearanceStatusDialogViewModel;
            }
            set
            {
                m_ReclearanceStatusDialogViewModel = value;
                RaisePropertyChanged(() => ReclearanceStatusDialogViewModel);
            }
        }

        /// <summary>
        /// Derives the reclearance-in-flight specification from an already loaded one. It reuses
        /// the user and Gufi, departure airport, aircraft configuration, flight level, loads, crew,
        /// mass limits and flight rules, starts the flight at the current UTC time, records the
        /// original route points and marks the result with IsReclearenceFlight. A null source, or a
        /// source without an aircraft, makes it throw before anything is returned.
        /// </summary>
        private EFlightSpecification CreateReclearanceInFlightSpecification(EFlightSpecification originalFlightSpec)
        {
            if (originalFlightSpec == null)
                throw new Exception("Error creating ReclearanceInFlight FlightSpec - source Flightspecification is missing");

            var flightSpec = new EFlightSpecification(originalFlightSpec.User, originalFlightSpec.Gufi);
            flightSpec.DepartureAirport = originalFlightSpec.DepartureAirport;
            flightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator = originalFlightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator;

            // Only the departure runway identifier goes into the SID/STAR calculation options,
            // with an empty second argument; a flight without a departure runway passes an empty
            // string.
            string SID = originalFlightSpec.DepartureRunway == null ? string.Empty : originalFlightSpec.DepartureRunway.Identifier;
            flightSpec.SIDSTARCalculationOptions = originalFlightSpec.GetSidStarCalculationSpecification(SID, "");

            // DepartureTime is taken from the clock rather than from the original, so the derived
            // flight departs at the moment it is created, in UTC.
            flightSpec.DepartureTime = DateTime.UtcNow;

            if (originalFlightSpec.Aircraft != null)
            {
                var flightNumber = originalFlightSpec.FLTNumber;
                var atcCallsign = originalFlightSpec.ATCCallsign;

                // The state is created from the original's aircraft rather than taken from the
                // original's state, so the configuration and loads copied below are written into
                // this new state object.
                flightSpec.AircraftState = originalFlightSpec.Aircraft.CreateStateObject() as EAircraftState;
                flightSpec.FLTNumber = flightNumber;
                flightSpec.ATCCallsign = atcCallsign;
            }
            else
                throw new ASFlightException("Error initializing aircraft", SeverityLevel.Critical);

            // The original's latest flight-level source is passed along with the level.
            flightSpec.SetFlightLevel(originalFlightSpec.Flightlevel, originalFlightSpec.LatestFlightLevelSource);
            flightSpec.ShouldInitializeFlightlevel = false; // This must be set AFTER "SetFlightLevel" - bug!!

            // copy the configuration
            (flightSpec.AircraftState as EAircraftState).CurrentConfiguration = (originalFlightSpec.AircraftState as EAircraftState).CurrentConfiguration;

            flightSpec.ShouldUploadFMS = originalFlightSpec.ShouldUploadFMS;

            flightSpec.ATCOtherInfoItem18 = originalFlightSpec.ATCOtherInfoItem18.Clone();

            flightSpec.ATCTypeOfFlight = originalFlightSpec.ATCTypeOfFlight;
            flightSpec.IncludeSIDSTARInATCRoute = originalFlightSpec.IncludeSIDSTARInATCRoute;

            
            // When max cargo is requested only that flag is copied and the compartments are left
            // as the new state holds them; otherwise cargo and luggage weights are copied
            // compartment by compartment together with AllowCargoOffLoad. If either list is not an
            // ECargoCompartmentList the weights are not copied.
            if (originalFlightSpec.ShouldCarryMaxCargo)
            {
                flightSpec.ShouldCarryMaxCargo = originalFlightSpec.ShouldCarryMaxCargo;
            }
            else
            {
                // Copy the cargo allocation
                var cargoList = originalFlightSpec.AircraftState.Structure.CargoCompartmentList as ECargoCompartmentList;
                if (cargoList != null)
                {
                    var cargoListFlight = flightSpec.AircraftState.Structure.CargoCompartmentList as ECargoCompartmentList;
                    if (cargoListFlight != null)
                    {
                        // The loop runs over the original's compartments by index, so every index
                        // i must also exist in the new state's compartment list.
                        for (int i = 0; i < cargoList.StructuralItems.Count; i++)
                        {
                            cargoListFlight.StructuralItems[i].CargoWeight = cargoList.StructuralItems[i].CargoWeight;
                            cargoListFlight.StructuralItems[i].LuggageWeight = cargoList.StructuralItems[i].LuggageWeight;
                        }
                    }
                }
                flightSpec.AllowCargoOffLoad = originalFlightSpec.AllowCargoOffLoad;
            }

            // Passenger loads are copied per compartment by index, like cargo: EPaxLoad.CreateCopy
            // builds the load from the source and target items, and the custom weight is rebuilt
            // with ASMass.Create from its value in its own unit, keeping amount and unit.
            // StandardLuggageEnabled is copied only when both lists are EPaxCompartmentList.
            var paxList = originalFlightSpec.AircraftState.Structure.PaxCompartmentList as EPaxCompartmentList;
            if (paxList != null)
            {
                var paxListFlight = flightSpec.AircraftState.Structure.PaxCompartmentList as EPaxCompartmentList;
                if (paxListFlight != null)
                {
                    for (int i = 0; i < paxList.StructuralItems.Count; i++)
                    {
                        paxListFlight.StructuralItems[i].PaxLoad = EPaxLoad.CreateCopy(paxList.StructuralItems[i], paxListFlight.StructuralItems[i]);
                        paxListFlight.StructuralItems[i].CustomWeight = ASMass.Create(paxList.StructuralItems[i].CustomWeight.In(paxList.StructuralItems[i].CustomWeight.Unit), (IMassUnit)paxList.StructuralItems[i].CustomWeight.Unit);
                    }
                    paxListFlight.StandardLuggageEnabled = paxList.StandardLuggageEnabled;
                }
            }
            // AllowPaxOffLoad is copied even when the passenger compartments could not be copied.
            flightSpec.AllowPaxOffLoad = originalFlightSpec.AllowPaxOffLoad;

            // Crew is not assigned wholesale: each crew entry of compartment j is added again to
            // compartment j of the new state through AddCrew with its role and member.
            var crewList = originalFlightSpec.AircraftState.Structure.CrewCompartmentList as ECrewCompartmentList;
            if (crewList != null)
            {
                var crewListFlight = flightSpec.AircraftState.Structure.CrewCompartmentList as ECrewCompartmentList;
                if (crewListFlight != null)
                {
                    for (int j = 0; j < crewList.StructuralItems.Count; j++)
                    {
                        var tempCrew = crewList.StructuralItems[j].Crew;
                        foreach (IECrew crew in tempCrew)
                        {
                            crewListFlight.StructuralItems[j].AddCrew(crew.CrewRole, crew.CrewMember);
                        }
                    }
                }
            }
            // The automatic/manual mode, a user-entered dry operating mass and the structural
            // take-off and landing mass limits carry over unchanged.
            flightSpec.AutoManual = originalFlightSpec.AutoManual;
            flightSpec.DryOperatingMassUserSpecified = originalFlightSpec.DryOperatingMassUserSpecified;
            flightSpec.TakeOffMassLimitStructural = originalFlightSpec.TakeOffMassLimitStructural;
            flightSpec.LandingMassLimitStructural = originalFlightSpec.LandingMassLimitStructural;

            // GenerateRoutePoints catches its own failures and returns an empty list, so a
            // route-point error still yields a specification, only without the original route
            // points.
            flightSpec.ReclearanceInFlightOriginalFlightRoutePoints = GenerateRoutePoints(originalFlightSpec);

            flightSpec.IsReclearenceFlight = true;

            // UpdateFlightRules runs after FlightRules is assigned so that it works from the
            // copied rules.
            flightSpec.FlightRules = originalFlightSpec.FlightRules;
            flightSpec.UpdateFlightRules();

            return flightSpec;
        }

        /// <summary>
        /// Builds the derived specification and replaces ReclearanceStatusDialogViewModel with a
        /// new dialog model prefilled with its flight level as text; Show = true opens it. The
        /// dialog's CloseCommand runs EditReclearanceInFlight with the specification passed to that
        /// command.
        /// </summary>
        private void ShowReclearanceStatus(EFlightSpecification flightSpec)
        {
            var rirFlightSpec = CreateReclearanceInFlightSpecification(flightSpec);

            ReclearanceStatusDialogViewModel = new ReclearanceStatusDialogViewModel(rirFlightSpec)
            {
                CurrentFlightlevel = rirFlightSpec.Flightlevel.ToString(),
                CloseCommand = new RelayCommand<EFlightSpecification>(EditReclearanceInFlight, EditReclearanceInFlight_CanExecute),
                Show = true
            };
        }

        /// <summary>
        /// Always true, so the dialog's close command is never disabled.
        /// </summary>
        private bool EditReclearanceInFlight_CanExecute(EFlightSpecification flightSpec)
        {
            return true;
        }

        /// <summary>
        /// Applies what the user typed into the reclearance dialog and hands the specification to
        /// the planning module. An empty remaining-fuel field gives zero fuel with
        /// FuelLoadPolicyType.None; otherwise the text is parsed with double.TryParse under the
        /// current culture and becomes a Predicted fuel policy with AllowUnderFuel set. Text that
        /// does not parse throws ApplicationException out of this handler, after the dialog has
        /// already been hidden.
        /// </summary>
        private void EditReclearanceInFlight(EFlightSpecification flightSpec)
        {
            ReclearanceStatusDialogViewModel.Show = false;
            flightSpec.FlightPlanningUseCase = EFlightPlanningUseCase.ReclearanceInFlight;

            if (string.IsNullOrEmpty(ReclearanceStatusDialogViewModel.RemainingFuel))
            {
                flightSpec.ReclearanceInFlightRemainingFuel = ASMass.Zero;
                flightSpec.FuelPolicy = EFuelPolicyFactory.CreateFuelPolicy(FuelLoadPolicyType.None, flightSpec.ReclearanceInFlightRemainingFuel, ASMass.Create(0, new Pound()), NextLegFuelPolicySettings.NotConsidered);
            }
            else
            {
                double remainingFuel = 0;
                if (!double.TryParse(ReclearanceStatusDialogViewModel.RemainingFuel, out remainingFuel))
                {
                    throw new ApplicationException("Invalid remaining fuel value");
                }

                // The number is read in the aircraft type's weight unit, so "5000" on a type whose
                // weight unit is kilograms becomes 5000 kg of remaining fuel.
                flightSpec.ReclearanceInFlightRemainingFuel = ASMass.Create(remainingFuel, flightSpec.Aircraft.Type.WeightUnit);
                flightSpec.FuelPolicy = EFuelPolicyFactory.CreateFuelPolicy(FuelLoadPolicyType.Predicted, flightSpec.ReclearanceInFlightRemainingFuel, ASMass.Create(0, new Pound()), NextLegFuelPolicySettings.NotConsidered);
                flightSpec.AllowUnderFuel = true;
            }

            // An empty flight-level field keeps the level copied from the original. Otherwise the
            // text must be an integer, so "350" becomes level 350; it is stored as
            // ReclearanceInFlightFlightlevel, applied with the spec's latest level source, and
            // ShouldInitializeFlightlevel is cleared after SetFlightLevel, the same order used in
            // CreateReclearanceInFlightSpecification.
            if (!string.IsNullOrEmpty(ReclearanceStatusDialogViewModel.CurrentFlightlevel))
            {
                int flightlevel = 0;
                if (!int.TryParse(ReclearanceStatusDialogViewModel.CurrentFlightlevel, out flightlevel))
                {
                    throw new ApplicationException("Invalid flightlevel value");
                }
                flightSpec.ReclearanceInFlightFlightlevel = flightlevel;

                flightSpec.SetFlightLevel(flightSpec.ReclearanceInFlightFlightlevel, flightSpec.LatestFlightLevelSource);
                flightSpec.ShouldInitializeFlightlevel = false;
            }

            // Only a specification that already has a taxi specification gets it replaced; the
            // replacement carries zero fuel in and out and keeps the spec's transaction
            // controller.
            if (flightSpec.TaxiSpecification != null)
            {
                //Remove taxi fuel
                flightSpec.TaxiSpecification = new ETaxiSpecification
                {
                    FuelIn = ASMass.Zero,
                    FuelOut = ASMass.Zero,
                    TransactionController = flightSpec.TransactionController
                };
            }
            
            // This is the same "EditFlight" event RaiseEditOrCloneFlight raises to open a flight;
            // the ReclearanceInFlight use case set above is what distinguishes it for the
            // receiver.
            Module.RaiseApplicationEvent(new Infrastructure.BaseClasses.ApplicationEvent { Data = flightSpec, EventIdentifier = "EditFlight" });
        }


        /// <summary>
        /// Excluded from serialization by NonSerialized; the logger is obtained for the
        /// FlightListViewModel type.
        /// </summary>
        [NonSerialized]
        private readonly ASLog m_Log =
            ASLogManager.Instance.GetLogger(typeof(FlightListViewModel));

        /// <summary>
        /// Full merged flight list of the last load for the selected users; null means the next
        /// read of Items must start a reload.
        /// </summary>
        private ObservableCollection<FlightItem> m_Source;
        /// <summary>
        /// The period-filtered copy of m_Source that m_Items wraps; UpdateFilteredSource replaces
        /// it with a new collection instead of changing it in place.
        /// </summary>
        private ObservableCollection<FlightItem> m_FilteredSource;
        /// <summary>
        /// The collection view handed to the grid through Items; rebuilt whenever the filtered list
        /// is.
        /// </summary>
        private QueryableCollectionView m_Items;
        private ObservableCollection<FlightItem> m_DraftFlights;
        /// <summary>
        /// Maps each ribbon period description to its DateTimeFilterItem; filled by
        /// InitializePeriodFilterTypes and read by SelectedPeriodFilterType.
        /// </summary>
        private Dictionary<string, DateTimeFilterItem> m_PeriodFilterTypesDictionary;
        /// <summary>
        /// Backing field of IsBusy, written from worker threads as well as from the UI thread.
        /// </summary>
        private bool m_IsBusy;
        private readonly IMATCCallsignManager m_ATCCallsignManager;
        /// <summary>
        /// Runs doRefreshSource off the UI thread; started from the Items getter and from
        /// RefreshCommand.
        /// </summary>
        private readonly BackgroundWorker m_BackgroundWorker;
        private IUser m_User;
        /// <summary>
        /// Shared by the reclearance and manual-ATC actions and disposed in Dispose.
        /// </summary>
        private CThreadedFlightDataController flightDataController;
        private bool m_URFMilitaryIdVisible;
        private bool m_URFIdVisible;
        private string m_URFIdFieldName;
        /// <summary>
        /// Aircraft repositories per user name, kept in step with SelectedUsers by AddRepository
        /// and RemoveRepository; aircraft lookups for a user whose key is absent return null.
        /// </summary>
        private Dictionary<string, IMAircraftRepository> m_AircraftRepositoryList;
        /// <summary>
        /// ATC call-sign managers per user name; AddRepository fills it, and getATCCallsign adds a
        /// manager on demand for a user not yet present.
        /// </summary>
        private Dictionary<string, IMATCCallsignManager> m_ATCCallsignManagerList;

        /// <summary>
        /// Wires the view model to its module. The account lists are built first, then the status
        /// and period filters are restored from user settings, the refresh worker is hooked up,
        /// feature switches are read once, and route-optimization setup is started on its own
        /// thread.
        /// </summary>
        public FlightListViewModel(IUserDependentModule module)
            : base(module)
        {
            LogInViewModel = new LogInViewModel();
            m_module = module;

            // Only a BaseUserDependentModule exposes UserLoggedInStatusChanged; with any other
            // module type the list does not react to logins.
            BaseUserDependentModule userDependentModule = m_module as BaseUserDependentModule;
            if (userDependentModule != null)
            {
                userDependentModule.UserLoggedInStatusChanged += UserLoggedInStatusChanged;
            }

            m_User = module.AssociatedUser;
            // Both dictionaries must exist before InitializeUserFilterDescriptors runs, because
            // selecting an account adds entries to them through AddRepository.
            m_AircraftRepositoryList = new Dictionary<string, IMAircraftRepository>();
            m_ATCCallsignManagerList = new Dictionary<string, IMATCCallsignManager>();
            m_ATCCallsignManager = ASConfiguration.EApplication.UserInstance(m_User).ATCCallsignManager;
            MAdditionalAirportInformationManager additionalAirportInformationManager = MAdditionalAirportInformationManager.CreateManagerInstance(m_User);
            MAdequateAirportManager adequateAirportManager = MAdequateAirportManager.GetManagerInstance(m_User);
            IMFuelPriceManager fuelPriceManager = ASConfiguration.EApplication.UserInstance(m_User).FuelPriceManager;

            // Restoring the period filter assigns PeriodFilter, which clears m_Source and writes
            // the chosen period back to the settings.
            InitializeUserFilterDescriptors();
            InitializeStatusFilterDescriptors();
            InitializePeriodFilterDescriptors();

            m_BackgroundWorker = new BackgroundWorker();

            m_BackgroundWorker.DoWork += m_BackgroundWorker_DoWork;
            m_BackgroundWorker.RunWorkerCompleted += m_BackgroundWorker_RunWorkerCompleted;

            FeaturesSettings features = ConfigurationHelper.GetConfiguration(m_User).Features;
            m_URFMilitaryIdVisible = features.URFMilitaryIdVisibleBool;
            m_URFIdVisible = features.URFIdVisibleBool;
            m_URFIdFieldName = features.URFIdFieldName;
            CompanyFuelVisible = features.CompanyFuelVisibleBool;
            CompanyFuelAlias = features.CompanyFuelAlias + ": ";
            IsCommercialFlightNumberVisible = features.CommercialFlightNoVisibleBool;

            // Route-optimization setup runs on a background thread, so the constructor returns
            // before the code tables, worker and timer exist.
            InitializeRouteOptimization();
        }
        

        /// <summary>
        /// Reacts to a login or logout of the module's user: ApplyFilter makes the grid read Items
        /// again, which gives an empty view while nobody is logged in, RefreshCommand starts a
        /// reload on the worker, and the account lists are rebuilt around the associated user
        /// before Items is raised once more.
        /// </summary>
        private void UserLoggedInStatusChanged(object sender, EventArgs eventArgs)
        {
            ApplyFilter();
            RefreshCommand.Execute(null);
            InitializeUserFilterDescriptors();
            ApplyFilter();
        }

        #region Methods

        /// <summary>
        /// Called when the module view closes. Handlers are detached before each worker and the
        /// timer are disposed, command fields are nulled so later reads create fresh commands, and
        /// the collection view and user reference are dropped. Finally every binding on the
        /// module's content is cleared so the view stops reading from this instance.
        /// </summary>
        public override void OnClose()
        {
            base.OnClose();


            if (m_BackgroundWorker != null)
            {
                m_BackgroundWorker.DoWork -= m_BackgroundWorker_DoWork;
                m_BackgroundWorker.RunWorkerCompleted -= m_BackgroundWorker_RunWorkerCompleted;

                m_BackgroundWorker.Dispose();
            }

            if (m_RouteOptimizationBackgroundWorker != null)
            {
                m_RouteOptimizationBackgroundWorker.DoWork -= m_RouteOptimizationBackgroundWorker_DoWork;
                m_RouteOptimizationBackgroundWorker.Dispose();
            }

            if (m_RouteOptimizationTimer != null)
            {
                m_RouteOptimizationTimer.Elapsed -= m_RouteOptimizationTimer_Elapsed;
                m_RouteOptimizationTimer.Dispose();
            }

            m_EditATCManuallyCommand = null;

            m_CreateReClearenceInFlightCommand = null;
            m_RefreshCommand = null;

            if(m_Items != null)
            {
                m_Items.Dispose();
            }

            m_Items = null;
            m_User = null;

            System.Windows.Controls.UserControl content = m_module.Content;            
            System.Windows.Data.BindingOperations.ClearAllBindings(content);
        }

        /// <summary>
        /// BackgroundWorker raises this on the synchronization context that was current when
        /// RunWorkerAsync was called, which is the UI thread when the worker was started from a
        /// binding or a command. Raising Items makes the grid call the getter again, which now
        /// finds m_Source loaded and filters it.
        /// </summary>
        private void m_BackgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            RaisePropertyChanged(() => Items);
        }

        /// <summary>
        /// Runs on a thread-pool thread; doRefreshSource catches its own exceptions, so errors from
        /// the load do not arrive at RunWorkerCompleted as e.Error.
        /// </summary>
        private void m_BackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            doRefreshSource();
        }

        #endregion

        #region QueryableCollectionView* Items

        public event EditFlightHandler EditFlight;
        public delegate void EditFlightHandler(EFlightSpecification item);
        public event CloneFlightHandler CloneFlight;
        public delegate void CloneFlightHandler(EFlightSpecification item);
        /// <summary>
        /// Reading this property drives loading and filtering. Without a logged-in user each read
        /// returns a new empty view. Otherwise IsBusy is set, and if nothing is loaded yet the
        /// refresh worker is started unless it is already running, and the current, possibly empty,
        /// view is returned; the worker's completion raises Items again. Once m_Source is loaded,
        /// every read re-filters it by period, returns a newly built view and clears IsBusy.
        /// </summary>
        public QueryableCollectionView Items
        {
            get
            {
                //Check user is logged in. Is not done on creation because we want the module to load initially however we also wish to defining the list as a ReadOnlyModule by doing so
                if (!IsUserLoggedIn)
                {
                    return new QueryableCollectionView(new List<FlightItem>());
                }

                IsBusy = true;
                
                if (m_FilteredSource == null)
                    m_FilteredSource = new ObservableCollection<FlightItem>();

                if (m_Items == null)
                    m_Items = new QueryableCollectionView(m_FilteredSource);

                if (m_Source == null)
                {
                    if (!m_BackgroundWorker.IsBusy)
                    {
                        m_BackgroundWorker.RunWorkerAsync();
                    }
                }
                else
                {
                    var flights = GetFilteredItems(m_Source);
                    UpdateFilteredSource(flights);
                    IsBusy = false;
                }
            
                return m_Items;
            }
        }

        #endregion

        /// <summary>
        /// True only when the module is present and reports a logged-in user; Module is cast to
        /// IUserDependentModule for the check.
        /// </summary>
        private bool IsUserLoggedIn
        {
            get { return Module != null && ((IUserDependentModule)Module).IsUserLoggedIn;}
        }

        #region WebService
        /// <summary>
        /// Chooses per user between the newer scheduled-flight service and the legacy query; any
        /// exception while reading the configuration selects the legacy path.
        /// </summary>
        private static bool UseNewWebservice(IUser user)
        {
            try
            {
                return ConfigurationHelper.GetConfiguration(user).Features.UseNewWebserviceBool;
            }
            catch (Exception)
            {
                return false;
            }
        }

        

        /// <summary>
        /// Collects crew-briefing flights for every selected user, keyed first by user name and
        /// then by the keys FlightListItemHandler builds. If two selected entries share a user name
        /// only the first result is kept. An exception ends the loop and returns the users fetched
        /// so far, so a failing account hides its own and all later accounts' crew-briefing
        /// flights. Runs on a pool thread alongside the other three queries of getFlightItemList.
        /// </summary>
        private Dictionary<string, Dictionary<string, FlightItem>> GetCrewBriefingFlights()
        {
            var crewBriefingFlights = new Dictionary<string, Dictionary<string, FlightItem>>();
            try
            {
                m_Log.Debug("Fetching CB flights");
                foreach(var userFlightFilter in SelectedUsers)
                {
                    var user = userFlightFilter.User;
                    var userKey = userFlightFilter.UserName;
                    Dictionary<string, FlightItem> crewBriefingFlightsForUser = null;
                    // The period bounds come from GetFromTimeCriteria and GetToTimeCriteria, which
                    // open both ends for the any-period filter. The route-optimization code lists
                    // are passed as they stand, which is null until InitializeRouteOptimization
                    // has loaded them.
                    crewBriefingFlightsForUser = FlightListItemHandler.GetCrewBriefingFlights(this, user, m_AircraftRepositoryList, m_RouteOptimizationStatusCodes, m_RouteOptimizationResultCodes, GetFromTimeCriteria(), GetToTimeCriteria());
                    if (!crewBriefingFlights.ContainsKey(userKey))
                    {
                        crewBriefingFlights.Add(userKey, crewBriefingFlightsForUser);
                    }                    
                }
            }
            catch (Exception exc)
            {
                m_Log.CriticalError("Error getting CrewBriefing flights. Flightlist will not show CrewBriefing flights.", exc);
            }
            m_Log.Debug("Done fetching CB flights");
            return crewBriefingFlights;
        }

        /// <summary>
        /// Collects scheduled flights per selected user, keyed by user name with the first entry
        /// kept on duplicates. Items from the newer service get their ATCId replaced through
        /// getATCCallsign, each with a fresh Guid; the legacy path returns a deferred query, so its
        /// filtering and call-sign work only run when getFlightItemList enumerates it, outside this
        /// try block. Failures are logged at debug level and return what was gathered.
        /// </summary>
        private Dictionary<string, IEnumerable<FlightItem>> GetScheduledFlights()
        {
            var scheduledFlights = new Dictionary<string, IEnumerable<FlightItem>>();
            try
            {
                foreach (var userFlightFilter in SelectedUsers)
                {
                    var user = userFlightFilter.User;
                    var userKey = userFlightFilter.UserName;
                    IEnumerable<FlightItem> scheduledFlightsForUser;
                    if (UseNewWebservice(user))
                    {
                        scheduledFlightsForUser = FlightListItemHandler.GetScheduledFlights(this, user, m_AircraftRepositoryList, GetFromTimeCriteria(), GetToTimeCriteria());
                        foreach (var flightItem in scheduledFlightsForUser)
                        {
                            flightItem.ATCId = getATCCallsign(user, flightItem.Ident, flightItem.ATCId, flightItem.Adep, flightItem.Dest, flightItem.STD, Guid.NewGuid());
                        }
                    }
                    else
                    {
                        scheduledFlightsForUser = getScheduledFlights(user);
                    }
                    if (!scheduledFlights.ContainsKey(userKey))
                    {
                        scheduledFlights.Add(userKey, scheduledFlightsForUser);
                    }
                }
            }
            catch (Exception exc)
            {
                m_Log.Debug("Error getting Scheduled flights. Flightlist will not show Scheduled flights.", exc);
            }
            return scheduledFlights;
        }

        /// <summary>
        /// Loads and merges every flight for the selected users. The four remote queries run as
        /// parallel tasks while this worker thread blocks until all have finished. Three of them
        /// catch their own errors and return partial dictionaries; an exception from
        /// getOptimizedRoutesList, or from enumerating a deferred legacy query, reaches the catch
        /// below. Per user, crew-briefing and scheduled flights are combined, their status columns
        /// are set from that user's AMEXSY entries, crew-briefing entries and optimized routes, and
        /// the result is united with earlier users'.
        /// </summary>
        private IEnumerable<FlightItem> getFlightItemList()
        {
            try
            {
                if (m_DraftFlights == null)
                    m_DraftFlights = new ObservableCollection<FlightItem>();

                Dictionary<string, Dictionary<string, FPLListItem>> AMEXSYFlights = null;
                Dictionary<string, Dictionary<string, FlightItem>> crewBriefingFlights = null;
                Dictionary<string, IEnumerable<FlightItem>> scheduledFlights = null;
                Dictionary<string, List<OptimizedRoute>> optimizedRoutesList = null;
               
                var tasks = new Task[]
                {
                    Task.Run(() => AMEXSYFlights = GetAMEXSYFlights()),
                    Task.Run(() => crewBriefingFlights = GetCrewBriefingFlights()),
                    Task.Run(() => scheduledFlights = GetScheduledFlights()),
                    Task.Run(() => optimizedRoutesList = getOptimizedRoutesList()),                    
                };
                // GetAwaiter().GetResult() rethrows a task failure as the original exception type
                // rather than wrapping it in an AggregateException.
                Task.WhenAll(tasks).GetAwaiter().GetResult();

                IEnumerable<FlightItem> itemList = new List<FlightItem>();
                foreach (var userFlightFilter in SelectedUsers)
                {
                    var flights = new List<FlightItem>();

                    var userKey = userFlightFilter.UserName;

                    Dictionary<string, FlightItem> CrewBriefingFlightsForUser;
                    if (crewBriefingFlights.TryGetValue(userKey, out CrewBriefingFlightsForUser))
                    {
                        // The null-conditional chain skips a user whose crew-briefing dictionary
                        // is null; a missing key leaves CrewBriefingFlightsForUser null, which
                        // setCBStatus and setRouteOptStatus treat as having no crew-briefing data.
                        if (CrewBriefingFlightsForUser?.Values?.Count > 0)
                        {
                            flights.AddRange(CrewBriefingFlightsForUser.Values);
                        }
                    }
                    IEnumerable<FlightItem> scheduledFlightsForUser;
                    if (scheduledFlights.TryGetValue(userKey, out scheduledFlightsForUser))
                    {
                        if (scheduledFlights?.Count > 0)
                        {
                            flights.AddRange(scheduledFlightsForUser);
                        }
                    }
                                        
                    // A user absent from the AMEXSY result leaves the dictionary null, and
                    // setAMEXSYStatus then leaves that user's AMEXSY status untouched.
                    Dictionary<string, FPLListItem> AMEXSYFlightsForUser = null;
                    AMEXSYFlights.TryGetValue(userKey, out AMEXSYFlightsForUser);

                    List<OptimizedRoute> optimizedRoutes;
                    optimizedRoutesList.TryGetValue(userKey, out optimizedRoutes);
                    
                    UpdateFlightsStatus(flights, AMEXSYFlightsForUser, CrewBriefingFlightsForUser, optimizedRoutes);

                    // Union is deferred and drops duplicates by FlightItem equality. Each round
                    // puts the current user's flights first, so for users A then B the result
                    // lists B's flights before A's; doRefreshSource materializes the chain.
                    itemList = flights.Union(itemList);
                }

                return itemList;
            }
            catch( Exception e )
            {
                m_Log.Warning( "Error while downloading flights", e );
                // On failure an empty collection is returned, so the next view shows no flights
                // rather than the previous list.
                return new ObservableCollection<FlightItem>();
            }
        }
        #endregion

        /// <summary>
        /// Filtering happens in the Items getter, so raising Items is all it takes: the grid reads
        /// it again and gets either a re-filtered view or, when m_Source was cleared, a reload.
        /// </summary>
        private void ApplyFilter()
        {
            RaisePropertyChanged(() => Items);
        }

        /// <summary>
        /// Reloads the flights and filters them using the period filter
        /// </summary>
        private void doRefreshSource()
        {
            try
            {
                // The route-optimization timer is stopped for the duration of the reload and
                // IsBusy is set; the route-optimization worker also returns at once while IsBusy
                // is true, so it does not walk m_Source while the list is being replaced.
                DisableRouteOptimizationTimer();
                IsBusy = true;
                // Building the collection here enumerates the deferred unions that
                // getFlightItemList returned.
                m_Source = new ObservableCollection<FlightItem>(getFlightItemList());
                var flights = GetFilteredItems(m_Source);
                UpdateFilteredSource(flights);
                // InitializeRouteOptimization starts a new thread on every refresh but only loads
                // the codes and creates the timer until that first succeeds. If that thread has
                // not created the timer yet, EnableRouteOptimizationTimer finds null and the timer
                // stays off until a later refresh enables it.
                InitializeRouteOptimization();
                EnableRouteOptimizationTimer();
            }
            catch (Exception exc)
            {
                // Errors are logged at debug level only, and IsBusy is reset in finally whether or
                // not the load succeeded.
                ASLog log = ASLogManager.Instance.GetLogger(typeof(FlightListViewModel));
                log.DebugFormat("Error during refresh: {0}", exc.ToString());
            }
            finally
            {
                IsBusy = false;
            }
        }
        
        #region PeriodFilter * Items

        private DateTimeFilterItem m_PeriodFilter;
        /// <summary>
        /// Gets or sets period filter
        /// </summary>
        /// <value>
        /// The currently set period filter
        /// </value>
        public DateTimeFilterItem PeriodFilter
        {
            // Each read refreshes FromTime and ToTime by constructing a new DateTimeFilterItem
            // from the stored description and copying its range into the stored instance, so the
            // range is whatever that constructor derives at the time of reading.
            // MatchCurrentDateTimeFilter reads this property twice for every flight it checks. A
            // null filter stays null.
            get
            {
                if (m_PeriodFilter == null)
                {
                    return null;
                }

                m_PeriodFilter = UpdatePeriodFilterItem(m_PeriodFilter);

                return m_PeriodFilter;
            }
            // Null is ignored. Setting a period clears m_Source, so the next Items read reloads
            // from the remote sources with the new time window instead of filtering the old list;
            // the description is then saved as the startup period.
            set
            {
                if (value == null)
                {
                    return;
                }

                m_PeriodFilter = UpdatePeriodFilterItem(value);

                m_Source = null;
                ApplyFilter();
                RaisePropertyChanged(() => PeriodFilter);
                SetStartupFilterPeriod(m_PeriodFilter);
            }
        }

        private StatusFilterItem m_StatusFilter;
        /// <summary>
        /// Gets or sets Status filter
        /// </summary>
        /// <value>
        /// The currently set filter
        /// </value>
        public StatusFilterItem StatusFilter
        {
            get
            {
                return m_StatusFilter;
            }
            // Null is ignored. A new status filter raises Items again and is saved as the startup
            // status.
            set
            {
                if (value == null)
                {
                    return;
                }

                m_StatusFilter = value;

                ApplyFilter();
                SetStatusFilterType(m_StatusFilter);
                RaisePropertyChanged(() => StatusFilter);
            }
        }

        private ObservableCollection<StatusFilterItem> m_StatusFilterItems;
        /// <summary>
        /// Gets or sets Status filter items.
        /// </summary>
        /// <value>
        /// The Status filter items.
        /// </value>
        public ObservableCollection<StatusFilterItem> StatusFilterItems
        {
            get
            {
                return m_StatusFilterItems;
            }
            set
            {
                m_StatusFilterItems = value;
                RaisePropertyChanged(() => StatusFilterItems);
            }
        }

        /// <summary>
        /// Gets or sets period filter items
        /// </summary>
        /// <value>
        /// Period filter items
        /// </value>
        private ObservableCollection<DateTimeFilterItem> m_PeriodFilterItems;
        public ObservableCollection<DateTimeFilterItem> PeriodFilterItems
        {
            get
            {
                return m_PeriodFilterItems;
            }
            set
            {
                m_PeriodFilterItems = value;

                RaisePropertyChanged(() => PeriodFilterItems);
            }
        }

        /// <summary>
        /// Offers four status choices: the localized 'all' entry, AUTO/MAN, MAN and DEL. The saved
        /// startup description picks the initial one, and DefaultIfEmpty falls back to 'all' when
        /// no description matches, for example when the setting is empty. Assigning StatusFilter
        /// also writes the choice back to the settings.
        /// </summary>
        private void InitializeStatusFilterDescriptors()
        {
            StatusFilterItems = new ObservableCollection<StatusFilterItem>();

            var allSchedulesState = new StatusFilterItem(Strings.FlightListView_TypeFilter_TypeName_All) { Description = Strings.FlightListView_TypeFilterDescriptor_All};
            var autoManState = new StatusFilterItem("AUTO/MAN") { Description = "AUTO/MAN" };
            var manState = new StatusFilterItem("MAN") { Description = "MAN" };
            var delState = new StatusFilterItem("DEL") { Description = "DEL" };

            StatusFilterItems.Add(allSchedulesState);
            StatusFilterItems.Add(autoManState);
            StatusFilterItems.Add(manState);
            StatusFilterItems.Add(delState);

            StatusFilter = StatusFilterItems.Where(i => i.Description == Properties.Settings.Default.FlightList_Startup_Filter_Status).DefaultIfEmpty(allSchedulesState).First();
        }
        /// <summary>
        /// Restores the startup period: the saved description selects a matching item and anything
        /// unknown falls back to the next-24-hours item. When the app setting ppsDebug is exactly
        /// "true" the previous-2/next-6-hours item replaces it, and because the PeriodFilter setter
        /// saves its value, that choice also becomes the saved startup period. First() throws if
        /// either built-in descriptor is missing from PeriodFilterItems.
        /// </summary>
        private void InitializePeriodFilterDescriptors()
        {
            CreatePeriodFilterDescriptors();
            
            DateTimeFilterItem dateTimeFilterItem = PeriodFilterItems.First(i => i.Description == Strings.FlightListView_PeriodFilterDescriptor_Next24Hrs);
            PeriodFilter = PeriodFilterItems.Where(i => i.Description == Properties.Settings.Default.FlightList_Startup_Filter_Period).DefaultIfEmpty(dateTimeFilterItem).First();
            if (ConfigurationManager.AppSettings["ppsDebug"] == "true")
            {
                DateTimeFilterItem dateTimeFilterItemDebug = PeriodFilterItems.First(i => i.Description == Strings.FlightListView_PeriodFilterDescriptor_Prev2Next6Hrs);
                PeriodFilter = dateTimeFilterItemDebug;
            }
        }

        /// <summary>
        /// Creates a list of period filter descriptors.
        /// </summary>
        private void CreatePeriodFilterDescriptors()
        {
            PeriodFilterItems = new ObservableCollection<DateTimeFilterItem>();

            var DefaultPeriodFilter = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_AnyPeriod);
            var PeriodFilterToday = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Today);
            var PeriodFilterToday2 = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Prev2Next6Hrs);
            var PeriodFilterTomorrow = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Tomorrow);
            var PeriodFilterLast24 = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Next24Hrs);   
            var PeriodFilterLast5Days = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Next120Hrs);
            var PeriodFilter7days = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Last7Days);            
            var PeriodFilterLast14Days = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Next14Days); 
            var PeriodFilterLast30days = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Next90Days);
            
            // The list offers the nine periods in this order: any period, last 7 days, previous
            // 2/next 6 hours, today, tomorrow, next 24 hours, next 120 hours, next 14 days, next
            // 90 days.
            PeriodFilterItems.Add(DefaultPeriodFilter);
            PeriodFilterItems.Add(PeriodFilter7days);
            PeriodFilterItems.Add(PeriodFilterToday2);
            PeriodFilterItems.Add(PeriodFilterToday);
            PeriodFilterItems.Add(PeriodFilterTomorrow);
            PeriodFilterItems.Add(PeriodFilterLast24);
            PeriodFilterItems.Add(PeriodFilterLast5Days);
            PeriodFilterItems.Add(PeriodFilterLast14Days);
            PeriodFilterItems.Add(PeriodFilterLast30days);
        }

        /// <summary>
        /// Updates a given period filter item to contain period descriptor from and to values.
        /// </summary>
        /// <param name="filterItem">The filter item.</param>
        /// <returns>updated period filter</returns>
        private DateTimeFilterItem UpdatePeriodFilterItem(DateTimeFilterItem filterItem)
        {
            // The passed instance itself is modified and returned, so anything else holding that
            // reference, such as PeriodFilterItems, sees the new range too; only the description
            // is taken from it.
            DateTimeFilterItem filter = filterItem;
            DateTimeFilterItem tempFilter = new DateTimeFilterItem(filterItem.Description);

            filter.FromTime = tempFilter.FromTime;
            filter.ToTime = tempFilter.ToTime;

            return filter;
        }

        /// <summary>
        /// Sets the first filter type to a user defined in configuration.
        /// </summary>
        /// <param name="statusFilter">currently set status filter</param>
        private void SetStartupFilterType(StatusFilterItem statusFilter)
        {
            Properties.Settings.Default.FlightList_Startup_Filter_Status = statusFilter.Description;
            SaveSettings();
        }

        /// <summary>
        /// Called via intermediate UI element (Ribbon and subsequent RibbonViewModel)
        /// Stores the setting and forces application.
        /// </summary>
        /// <param name="statusFilter">currently set status filter</param>
        private void SetStatusFilterType(StatusFilterItem statusFilter)
        {
            Properties.Settings.Default.FlightList_Startup_Filter_Status = statusFilter.Description;
            SaveSettings();
        }

        /// <summary>
        /// Sets the first filter period to a user defined in configuration.
        /// </summary>
        /// <param name="periodFilter">currently set period filter</param>
        private void SetStartupFilterPeriod(DateTimeFilterItem periodFilter)
        {
            Properties.Settings.Default.FlightList_Startup_Filter_Period = periodFilter.Description;
            SaveSettings();
        }

        /// <summary>
        /// Keeps the flights whose STD falls in the current period. The check runs through PLINQ
        /// without AsOrdered, so the resulting list need not keep the input order; a null input
        /// gives an empty collection.
        /// </summary>
        private ICollection<FlightItem> GetFilteredItems(IEnumerable<FlightItem> flightItems)
        {
            if (flightItems == null)
                return new ObservableCollection<FlightItem>();

            var filteredFlights = flightItems.AsParallel().Where(f => MatchCurrentDateTimeFilter(f.STD)).ToList();

            return filteredFlights;
        }

        /// <summary>
        /// Determines if the given DateTime falls within the currently specified DateTime FilterItem.
        /// </summary>
        /// <param name="STD">departure</param>
        /// <returns>true if within the period</returns>
        private bool MatchCurrentDateTimeFilter(DateTime STD)
        {
            // Both ends are inclusive: with a range of 10:00 to 12:00, a departure at 12:00
            // matches and one at 12:01 does not.
            bool STDMatchesPeriod = (PeriodFilter.FromTime <= STD) && (PeriodFilter.ToTime >= STD);
            return STDMatchesPeriod;
        }

        /// <summary>
        /// Determines if the given DateTime falls within the currently specified STatus FilterItem.
        /// </summary>
        /// <param name="type">departure</param>
        /// <returns>true if match on status</returns>
        private bool MatchCurrentStatusFilter(string type)
        {
            // An empty type passes every filter except MAN and DEL. A non-empty type matches when
            // it is a substring of the filter description or the 'all' filter is active, so a
            // flight typed "MAN" matches both "MAN" and "AUTO/MAN", while "AUTO" matches
            // "AUTO/MAN" only.
            if (string.IsNullOrEmpty(type))
            {
                if (StatusFilter.Description == "MAN" || StatusFilter.Description == "DEL")
                    return false;
                else
                    return true;
            }
            else
            {
                bool MatchesCauseType = StatusFilter.Description.Contains(type) || StatusFilter.Description == Strings.FlightListView_TypeFilterDescriptor_All;
                return MatchesCauseType;
            }
        }

        /// <summary>
        /// Persists the application settings that the filter and account setters have changed.
        /// </summary>
        private void SaveSettings()
        {
            Properties.Settings.Default.Save();
        }


        /// <summary>
        /// The flag is written at once on the calling thread, which may be a worker; the change
        /// notification and RefreshCommand's CanExecuteChanged are posted to the UI thread with
        /// BeginInvoke, so bound controls update shortly afterwards rather than inside this call.
        /// </summary>
        public bool IsBusy
        {
            get
            {
                return m_IsBusy;
            }
            set
            {
                m_IsBusy = value;

                DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
                {
                    RaisePropertyChanged("IsBusy");
                    RefreshCommand.RaiseCanExecuteChanged();
                }));
            }
        }

        #endregion

        #region title

        public string Title
        {
            get { return "Flight List"; }
        }

        #endregion

        #region Commands

        private RelayCommand<FlightItem> m_EditFlightCommand;
        /// <summary>
        /// Has no CanExecute, so the command is always enabled; a null parameter is ignored in
        /// RaiseEditFlightEvent.
        /// </summary>
        public RelayCommand<FlightItem> EditFlightCommand
        {
            get
            {
                if (m_EditFlightCommand == null)
                {
                    m_EditFlightCommand = new RelayCommand<FlightItem>(
                        f =>
                        RaiseEditFlightEvent(f));
                }

                return m_EditFlightCommand;
            }
        }

        private RelayCommand m_EditATCManuallyCommand;
        /// <summary>
        /// Enabled only when a module specification named ICAOFplLiteModuleSpecification is
        /// registered; it works on SelectedItem rather than on a command parameter and asks for
        /// confirmation first.
        /// </summary>
        public RelayCommand EditATCManuallyCommand
        {
            get
            {
                if (m_EditATCManuallyCommand == null)
                    m_EditATCManuallyCommand = new RelayCommand(RaiseEditATCEvent, IsDetachedICAOFPLInstalled);

                return m_EditATCManuallyCommand;
            }
        }

        private RelayCommand<FlightItem> m_CloneFlightCommand;
        public RelayCommand<FlightItem> CloneFlightCommand
        {
            get
            {
                if (m_CloneFlightCommand == null)
                {
                    m_CloneFlightCommand = new RelayCommand<FlightItem>(
                        f =>
                        RaiseCloneFlightEvent(f));
                }

                return m_CloneFlightCommand;
            }
        }

        private RelayCommand m_RefreshCommand;
        /// <summary>
        /// RunWorkerAsync throws InvalidOperationException if the worker is already running, and
        /// the !IsBusy CanExecute gate is what keeps a second refresh out while a load is in
        /// progress.
        /// </summary>
        public RelayCommand RefreshCommand
        {
            get
            {
                if (m_RefreshCommand == null)
                {
                    m_RefreshCommand = new RelayCommand(() =>
                    {
                        m_BackgroundWorker.RunWorkerAsync();
                    },
                    () =>
                    {
                        return !IsBusy;
                    });
                }

                return m_RefreshCommand;
            }
        }

        private ObservableCollection<ASRibbonContextPageGroup> _ribbonItems;

        #endregion

        #region Helper methods

        /// <summary>
        /// Does nothing until the Items getter has created m_FilteredSource. Otherwise both the
        /// list and its QueryableCollectionView are replaced by new instances, so a grid still
        /// holding the old view sees no change until Items is raised and read again. The selection
        /// is cleared through the UI dispatcher so that no selection carries over into the new
        /// view.
        /// </summary>
        private void UpdateFilteredSource(ICollection<FlightItem> flights)
        {           
            if (m_FilteredSource != null)
            {
                m_FilteredSource = (flights != null && flights.Count > 0) ? new ObservableCollection<FlightItem>(flights) : new ObservableCollection<FlightItem>();
                m_Items = new QueryableCollectionView(m_FilteredSource);
                DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
                {
                    SelectedItem = null;
                }));
            }
        }

        /// <summary>
        /// Opens a list item for editing. After the aircraft check, the account's configuration is
        /// checked when the item has a user, and the user may let the application repair reported
        /// problems. The flight opens only if there were no problems or the repair reported none
        /// left; declining, or a repair that still reports problems, returns without opening.
        /// Conversion and event raising run under a wait cursor, with the same 'ErrorCode:' message
        /// handling as the other actions.
        /// </summary>
        private void RaiseEditFlightEvent(FlightItem item)
        {
            if (item != null)
            {
                if (GetAircraft(item) == null)
                {
                    MessageBox.Show("Unable to open flight: Aircraft used in flight was not found!", "Error opening flight", MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }

                if (item.User != null)
                {
                    // ExecuteIntegrityCheck returns an empty string when the account's
                    // configuration is complete; otherwise its text lists what is missing and is
                    // shown in the prompt.
                    string intestatus = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ExecuteIntegrityCheck(item.User);
                    if (!string.IsNullOrEmpty(intestatus))
                    {
                        bool IntegrityStatus = false;
                        var msg = $"PPS8 configuration is incomplete.\nError occurred during integritycheck of account '{item.User.CurrentAccount.Name}'.\n\rPress YES to automatic repair data for following settings:\n\r{intestatus}";
                        if (Xceed.Wpf.Toolkit.MessageBox.Show(msg, "Error opening flight", MessageBoxButton.YesNo, MessageBoxImage.Stop) == MessageBoxResult.Yes)
                        {
                            intestatus = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ExecuteIntegrityRepairing(item.User);
                            if (!string.IsNullOrEmpty(intestatus))
                            {
                                msg = $"PPS8 configuration is incomplete.\nError occurred during integritycheck of account '{item.User.CurrentAccount.Name}'.\n\r{intestatus}";
                                // Whichever button closes this box, the flight is not opened:
                                // IntegrityStatus is still false when control reaches the check
                                // below.
                                if (Xceed.Wpf.Toolkit.MessageBox.Show(msg, "Error opening flight", MessageBoxButton.OK, MessageBoxImage.Stop) == MessageBoxResult.OK)
                                    return;
                            }
                            else
                            {
                                IntegrityStatus = true;
                            }
                        }


                        if (!IntegrityStatus)
                        {
                            return;
                        }
                    }
                }
                
                using (new WindowWaitCursor())
                {
                    try
                    {
                        RaiseEditOrCloneFlight(item, false);
                    }
                    catch (Exception exc)
                    {
                        m_Log.CriticalError(Strings.Error_opening_flight_caption, exc);

                        var error = Strings.Error_opening_flight_text;
                        if (exc.Message.IndexOf("ErrorCode:", StringComparison.InvariantCultureIgnoreCase) >= 0)
                            error += Environment.NewLine + exc.Message.Substring(exc.Message.IndexOf("ErrorCode", StringComparison.InvariantCultureIgnoreCase));

                        MessageBox.Show(error, Strings.Error_opening_flight_caption, MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                }
            }
        }

        /// <summary>
        /// Shared by edit and clone. A telemetry time sequence is started under a new Guid labelled
        /// by the action, and the same Guid is stored on the specification as its
        /// TelemetryIdentifier. The use case then follows the action and source: clones get
        /// CloneFlight and the "CloneFlight" event, crew-briefing and scheduled items get their own
        /// open use cases, and any other source keeps what ToFlightSpec produced before the
        /// "EditFlight" event is raised.
        /// </summary>
        private void RaiseEditOrCloneFlight(FlightItem item, bool createClone = false)
        {
           Guid eventid = Guid.NewGuid();
            Telemetry.StartTimeSequence(eventid, createClone ? "Clone Flight" : "Edit Flight", item.User);
            Telemetry.TrackTimeSequence(eventid, "Begin", item.User, DateTime.Now);
            // For a clone, ToFlightSpec assigns a new Gufi, so the copy is a different flight from
            // the one in the list.
            EFlightSpecification flightSpec = ToFlightSpec(item, createClone);

            flightSpec.ApplicationVersion = Module.ModuleSpecification.PPS8ProgramVersion;
            flightSpec.TelemetryIdentifier = eventid;

            flightSpec.FlightSpecificationChanged += item.FlightSpecificationChanged;

            if (createClone)
            {
                // A clone records that its source had been uploaded to crew briefing through
                // WasCloneOfUploadedToCrewbriefing, whereas an edited crew-briefing flight sets
                // WasUploadedToCrewbriefing.
                if (item.Source == Strings.FlightListView_TypeFilter_TypeName_CrewBriefing)
                {
                    flightSpec.WasCloneOfUploadedToCrewbriefing = true;
                }
                flightSpec.FlightPlanningUseCase = EFlightPlanningUseCase.CloneFlight;
                Module.RaiseApplicationEvent(new Infrastructure.BaseClasses.ApplicationEvent { Data = flightSpec, EventIdentifier = "CloneFlight" });
            }
            else
            {
                if (item.Source == Strings.FlightListView_TypeFilter_TypeName_CrewBriefing)
                {
                    flightSpec.FlightPlanningUseCase = EFlightPlanningUseCase.OpenExistingCrewBriefingFlight;
                    flightSpec.WasUploadedToCrewbriefing = true;
                }
                else if (item.Source == Strings.FlightListView_TypeFilterDescriptor_ScheduledFlights)
                {
                    flightSpec.FlightPlanningUseCase = EFlightPlanningUseCase.OpenExistingScheduledFlight;
                }

                Module.RaiseApplicationEvent(new Infrastructure.BaseClasses.ApplicationEvent { Data = flightSpec, EventIdentifier = "EditFlight" });
            }
        }

        /// <summary>
        /// Mirrors RaiseEditFlightEvent, including the integrity check and repair prompt, but with
        /// copy-related captions and RaiseEditOrCloneFlight called with createClone set.
        /// </summary>
        private void RaiseCloneFlightEvent(FlightItem item)
        {
            if (item != null)
            {
                if (GetAircraft(item) == null)
                {
                    MessageBox.Show("Unable to create a copy of flight: Aircraft used in flight was not found!", "Error creating a copy of flight", MessageBoxButton.OK, MessageBoxImage.Warning);
                    return;
                }

                if (item.User != null)
                {
                    string intestatus = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ExecuteIntegrityCheck(item.User);
                    if (!string.IsNullOrEmpty(intestatus))
                    {
                        bool IntegrityStatus = false;
                        var msg = $"PPS8 configuration is incomplete.\nError occurred during integritycheck of account '{item.User.CurrentAccount.Name}'.\n\rPress YES to automatic repair data for following settings:\n\r{intestatus}";
                        if (Xceed.Wpf.Toolkit.MessageBox.Show(msg, "Error creating a copy of flight", MessageBoxButton.YesNo, MessageBoxImage.Stop) == MessageBoxResult.Yes)
                        {
                            intestatus = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ExecuteIntegrityRepairing(item.User);
                            if (!string.IsNullOrEmpty(intestatus))
                            {
                                msg = $"PPS8 configuration is incomplete.\nError occurred during integritycheck of account '{item.User.CurrentAccount.Name}'.\n\r{intestatus}";
                                if (Xceed.Wpf.Toolkit.MessageBox.Show(msg, "Error creating a copy of flight", MessageBoxButton.OK, MessageBoxImage.Stop) == MessageBoxResult.OK)
                                    return;
                            }
                            else
                            {
                                IntegrityStatus = true;
                            }
                        }
                        

                        if (!IntegrityStatus)
                        {
                            return;
                        }
                    }
                }
                
                using (new WindowWaitCursor())
                {
                    try
                    {
                        
                        RaiseEditOrCloneFlight(item, true);
                    }
                    catch (Exception exc)
                    {
                        m_Log.CriticalError(Strings.Error_creating_copy_caption, exc);

                        var error = Strings.Error_creating_copy_text;
                        if (exc.Message.IndexOf("ErrorCode:", StringComparison.InvariantCultureIgnoreCase) >= 0)
                            error += Environment.NewLine + exc.Message.Substring(exc.Message.IndexOf("ErrorCode", StringComparison.InvariantCultureIgnoreCase));

                        MessageBox.Show(error, Strings.Error_creating_copy_caption, MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                }
            }
        }

        /// <summary>
        /// Wraps route-point generation so that a failure is logged, reported through
        /// CInfoErrorController with the flight's unique id, and answered with an empty list
        /// instead of an exception.
        /// </summary>
        private List<IERoutePoint> GenerateRoutePoints(EFlightSpecification flightSpec)
        {
            var routePoints = new List<IERoutePoint>();
            try
            {
                routePoints = Controller.RouteDataController.CRouteDataController.GenerateRoutePoints(flightSpec);
            }
            catch(Exception exception)
            {
                m_Log.CriticalError("RoutePoint generation error", exception);                
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "An error occurred during generation of route points", flightSpec?.UniqueId);
            }
            return routePoints;
        }

        /// <summary>
        /// The manual ATC editor counts as available only when ModuleContainer has a module
        /// specification registered under this name.
        /// </summary>
        private bool IsDetachedICAOFPLInstalled()
        {
            return ModuleContainer.IsRegistered<IModuleSpecification>("ICAOFplLiteModuleSpecification");
        }

        /// <summary>
        /// Shows a confirmation warning first; the actual work happens in confirmDialog_Confirmed
        /// once the user confirms. Each run creates a new dialog and subscribes the handler to it.
        /// </summary>
        private void RaiseEditATCEvent()
        {
            ASConfirmationDialog confirmDialog = new ASConfirmationDialog(400);
            confirmDialog.Confirmed += confirmDialog_Confirmed;
            confirmDialog.ShowDialog(Strings.FlightListView_EditATCManually_WarningHeader, Strings.FlightListView_EditATCManually_WarningContent);
        }

        /// <summary>
        /// Prepares the selected flight for manual ATC editing. The flight is read into a
        /// specification and loaded into the shared flightDataController with automatic
        /// flight-level initialisation and selection turned off before the calculation. Nothing is
        /// raised when the controller has no aircraft. Otherwise the zero-fuel mass is checked
        /// against the type's maximum, a fresh calculation runs, and on success the flight log,
        /// converted to a DTO, is sent in an "EditFlightManually" event; each failure is logged and
        /// shown.
        /// </summary>
        private void confirmDialog_Confirmed(object sender, EventArgs e)
        {
            using (new WindowWaitCursor())
            {
                if (SelectedItem != null)
                {

                    if (GetAircraft(SelectedItem) == null)
                    {
                        m_Log.CriticalError(Strings.Error_opening_manualATC_caption + " - " + Strings.Error_opening_manualATC_unable_open_flight);
                        MessageBox.Show(Strings.Error_opening_manualATC_unable_open_flight, Strings.Error_opening_manualATC_caption, MessageBoxButton.OK, MessageBoxImage.Warning);
                        return;
                    }

                    try
                    {
                        EFlightSpecification flightSpec = null;

                        if (SelectedItem.Source != Strings.FlightListView_TypeFilter_TypeName_DraftFlight)
                        {
                            flightSpec = ToFlightSpec(SelectedItem);
                        }

                        // As in the reclearance action, the first use constructs the shared
                        // controller and later uses only swap its FlightSpec.
                        if (flightDataController == null)
                        {
                            flightDataController = new CThreadedFlightDataController(flightSpec, false, false);
                        }
                        else
                        {
                            flightDataController.FlightSpec = flightSpec;
                        }

                        flightDataController.FlightSpec.ShouldInitializeFlightlevel = false;
                        flightDataController.AutoSelectFlightLevel = false;
                        // The EET-in-remarks setting is read from the module's own user m_User,
                        // not from the selected item's user.
                        flightSpec.IncludeEETInATCRemarks = ASConfiguration.EApplication.UserInstance(m_User).UserSettings.IncludeEETInRemarks;

                        if (flightDataController.Aircraft != null)
                        {
                            ASMass zeroFuelMass = flightSpec.ZeroFuelMass;
                            ASMass maxzfm = flightSpec.AircraftState.Aircraft.Type.MaxZeroFuelMass;
                            // An exceeded maximum zero-fuel mass stops here with a logged error
                            // and a message, before any calculation is run.
                            if (zeroFuelMass.BiggerThan(maxzfm, 1))
                            {
                                m_Log.CriticalError(Strings.Error_opening_manualATC_caption + " - " + Strings.Error_opening_manualATC_exceeded_mass_limit);
                                MessageBox.Show(Strings.Error_opening_manualATC_exceeded_mass_limit, Strings.Error_opening_manualATC_caption, MessageBoxButton.OK, MessageBoxImage.Warning);
                                return;
                            }
                       
                            if (flightDataController.PerformFreshCalculation())
                            {   
                                var flightlog = DTOFlightLogConverter.ToDTOFlightLog( flightDataController.FlightSpec, flightDataController.FlightLog );

                                // The event data is an object array holding the DTO flight log,
                                // the controller's AFTN addresses and the spec's user, in that
                                // order.
                                Module.RaiseApplicationEvent(new ApplicationEvent { Data = new object[]{ flightlog, flightDataController.FlightLog.AFTNAddresses, flightSpec.User }, EventIdentifier = "EditFlightManually" });
                            }
                            else
                            {
                                m_Log.CriticalError(Strings.Error_opening_manualATC_caption + " - " + Strings.Error_opening_manualATC_calculation_failed);
                                MessageBox.Show(Strings.Error_opening_manualATC_calculation_failed, Strings.Error_opening_manualATC_caption, MessageBoxButton.OK, MessageBoxImage.Warning);
                                return;
                            }
                        }
                    }
                    catch (Exception exc)
                    {
                        m_Log.CriticalError(Strings.Error_opening_manualATC_caption, exc);

                        var error = Strings.Error_opening_manualATC_text;
                        if (exc.Message.IndexOf("ErrorCode:", StringComparison.InvariantCultureIgnoreCase) >= 0)
                            error += Environment.NewLine + exc.Message.Substring(exc.Message.IndexOf("ErrorCode", StringComparison.InvariantCultureIgnoreCase));

                        MessageBox.Show(error, Strings.Error_opening_manualATC_caption, MessageBoxButton.OK, MessageBoxImage.Warning);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the selected item.
        /// </summary>
        private FlightItem m_SelectedItem;
        public FlightItem SelectedItem
        {
            get
            {
                return m_SelectedItem;
            }
            set
            {
                // AutoMan is raised too because it reads through SelectedItem, and the reclearance
                // command raises CanExecuteChanged so controls bound to it query it again.
                m_SelectedItem = value;
                RaisePropertyChanged(() => SelectedItem);
                RaisePropertyChanged(() => AutoMan);
                CreateReClearenceInFlightCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Gets the auto man values
        /// </summary>
        public ObservableCollection<string> AutoManList
        {
            get
            {
                // A new collection is built on every read.
                return new ObservableCollection<string>() { "AUTO", "MAN" };
            }
        }

        /// <summary>
        /// Gets or sets auto man
        /// </summary>
        public string AutoMan
        {
            get
            {
                if (SelectedItem == null)
                    return string.Empty;

                return SelectedItem.AutoMan;
            }
            set
            {
                // Without a selection the value is dropped. The remote record is updated before
                // the local value, so if the service call throws, SelectedItem keeps its old
                // AutoMan and the exception leaves the setter.
                if (SelectedItem == null)
                    return;

                doUpdateAutomanInDatabase(SelectedItem, value);
                SelectedItem.AutoMan = value;

                RaisePropertyChanged(() => AutoMan);
            }
        }

        /// <summary>
        /// Writes the AUTO/MAN value to the system that holds the flight. Crew-briefing items, and
        /// any item whose legacy ScheduleFlightID is 0, go to the crew-briefing service by
        /// CrewBriefingId; other items go to the legacy scheduled-flight service by
        /// ScheduleFlightID. Items without a legacy record are skipped, and each service proxy is
        /// disposed after its single call.
        /// </summary>
        private void doUpdateAutomanInDatabase(FlightItem item, string autoManvalue)
        {
            if (item == null || item.LegacyItem == null)
                return;

            if (item.Source == Strings.FlightListView_TypeFilter_TypeName_CrewBriefing || item.LegacyItem.ScheduleFlightID == 0)
            {
                int id = item.CrewBriefingId;
                using (IPPSToCrewBriefingService service = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                {
                    service.SetCBAUTOMAN(id, autoManvalue);
                }
            }
            else
            {
                using (ILegacyScheduledFlightService service = WebServiceFactoryFacade.GetLegacyScheduledFlightService())
                {
                    service.SetAutoMan(item.LegacyItem.ScheduleFlightID, autoManvalue);
                }
            }
        }
        #endregion

        #region Work

        #region Work_WS

        /// <summary>
        /// Fetches each selected user's AMEXSY flight plans and indexes them by the composite key
        /// of getMagicString, keeping the first plan for a duplicate key. Plans whose FLTNumber
        /// differs from ATCId also become reachable under alias keys, which are added once every
        /// plan has been examined. The outer dictionary is keyed by user name, first entry kept.
        /// Failures are logged at debug level and return the users processed so far.
        /// </summary>
        private Dictionary<string, Dictionary<string, FPLListItem>> GetAMEXSYFlights()
        {
            var flightslist = new Dictionary<string, Dictionary<string, FPLListItem>>();
            try
            {
                foreach (var userFlightFilter in SelectedUsers)
                {
                    var merged = new Dictionary<string, FPLListItem>();
                    var flights = new Dictionary<string, FPLListItem>();
                    var user = userFlightFilter.User;
                    var userKey = userFlightFilter.UserName;
                    using (IAMEXSYService AMEXSYService = WebServiceFactoryFacade.GetAMEXSYService())
                    {
                        var FPLListItems = AMEXSYService.GetPPSUserFPLListWithInterval(user, "");

                        foreach (var FPLListItem in FPLListItems)
                        {
                            var myMagicString = getMagicString(FPLListItem);
                            if (!flights.ContainsKey(myMagicString))
                            {
                                flights.Add(myMagicString, FPLListItem);
                            }
                        }
                    }
                    // Now check if combination of departure and destination occur in aftnmessage and matches a ScheduledFlight. If they do, use the aftnmessages ATCDep and ATCDest in stead.
                    foreach (var flight in flights.Values)
                    {
                        if (flight.FLTNumber != flight.ATCId)
                        {
                            var myMagicString = getMagicString(flight);
                            // For a plan with FLTNumber "XYZ12345", ATCId "XYZ123" and key
                            // "XYZ12345-AAAA-BBBB-T", the first alias drops the first three
                            // characters of the key, giving "12345-AAAA-BBBB-T", and the second
                            // substitutes the ATCId, giving "XYZ123-AAAA-BBBB-T". The first alias
                            // is only made for flight numbers of eight or more characters.
                            if (flight.FLTNumber.Length >= 8)
                            {
                                //check if it exists in FL8 format.
                                var myMagicStringWithout = myMagicString.Substring(3);
                                if (!flightslist.ContainsKey(myMagicStringWithout) && !merged.ContainsKey(myMagicStringWithout))
                                {
                                    merged.Add(myMagicStringWithout, flight);
                                }
                            }
                            myMagicString = myMagicString.Replace(flight.FLTNumber, flight.ATCId);
                            if (!flightslist.ContainsKey(myMagicString) && !merged.ContainsKey(myMagicString))
                            {
                                merged.Add(myMagicString, flight);
                            }
                        }
                    }

                    // Dictionary.Add throws when an alias equals a key already in flights; the
                    // outer catch then ends the whole fetch, keeping only the users added before
                    // this one.
                    merged.ToList().ForEach(x => flights.Add(x.Key, x.Value));

                    if (!flightslist.ContainsKey(userKey))
                    {
                        flightslist.Add(userKey, flights);
                    }
                }
            }
            catch (Exception exc)
            {
                m_Log.Debug("Error getting AMEXSY flights. Flightlist will not show AMEXSY status for all flights.", exc);
            }

            return flightslist;
        }
#endregion

        #region Work_local

        /// <summary>
        /// Chooses the label prefix for the load column: the localized cargo label unless the text
        /// equals the integer value of ELoadTypes.PassengerAndCargoLoad or PassengerPriorityLoad
        /// written as digits, which selects the payload label. Null or empty text gives the cargo
        /// label, and the returned text always ends with ": ".
        /// </summary>
        private static string GetLoadTypeName(string loadType)
        {
            var loadTypeName = $"{Strings.FlightListView_LoadTypeName_Cargo}: ";

            if (!string.IsNullOrEmpty(loadType))
            {
                if (loadType.Equals(((int)ELoadTypes.PassengerAndCargoLoad).ToString()) ||
                    loadType.Equals(((int)ELoadTypes.PassengerPriorityLoad).ToString()))
                {
                    loadTypeName = $"{Strings.FlightListView_LoadTypeName_Payload}: ";
                }
            }

            return loadTypeName;
        }

        /// <summary>
        /// The any-period filter is sent to the remote queries as an open range from
        /// DateTime.MinValue to DateTime.MaxValue instead of the range its item holds; every other
        /// filter sends its own FromTime, recomputed through the PeriodFilter getter.
        /// </summary>
        private DateTime GetFromTimeCriteria()
        {
            return (PeriodFilter.Description == Strings.FlightListView_PeriodFilterDescriptor_AnyPeriod) ? DateTime.MinValue : PeriodFilter.FromTime;
        }

        /// <summary>
        /// Upper-bound counterpart of GetFromTimeCriteria, giving DateTime.MaxValue for the
        /// any-period filter.
        /// </summary>
        private DateTime GetToTimeCriteria()
        {
            return (PeriodFilter.Description == Strings.FlightListView_PeriodFilterDescriptor_AnyPeriod) ? DateTime.MaxValue : PeriodFilter.ToTime;
        }

        /// <summary>
        /// Legacy path for scheduled flights. GetAllScheduledFlights runs now, but the Where and
        /// Select are deferred, so the period check and the building of FlightItems only happen
        /// when the result is enumerated.
        /// </summary>
        private IEnumerable<FlightItem> getScheduledFlights(IUser user)
        {
            var scheduledFlights = LegacyFlightListMethods.GetAllScheduledFlights(user);
            // Each kept flight's Gufi is parsed from SchGuidId, which throws FormatException for
            // text that is not a GUID. TotalLoad is built from TotalLuggage in pounds, while
            // MassUnit follows the aircraft in the user's repository and is null when that
            // aircraft is not found. getATCCallsign also writes the resolved call sign back into
            // the legacy record.
            var item = scheduledFlights.Where(f => MatchCurrentDateTimeFilter(f.SchTimeDep)).Select(f => new FlightItem(this, Guid.Parse(f.SchGuidId))
            {

                STD = f.SchTimeDep,
                Adep = f.Adep,
                Dest = f.Dest,
                ALT1 = f.Alt1,
                ALT2 = f.Alt2,
                DALT = f.DAlt,
                ATCRoute = f.Route,
                Ident = f.Ident,
                ATCId = getATCCallsign(user, f),
                CommercialFlightNumber = f.CommercialFlightNumber,
                ACFT = f.AcftId,
                FuelPolicyType = FuelLoadPolicyType.None,
                FuelPolicyValue = ASMass.Create(),
                ActualFuel = ASMass.Create(),
                CompanyFuel = ASMass.Create(),
                LoadTypeName = GetLoadTypeName(f.LoadType),
                TotalLoad = getMassFromDouble(f.TotalLuggage, new Pound()),
                MassUnit = getMassUnitFromAircraft(user, f.AcftId),
                FlightLevel = f.FL,
                TotalPax = f.TotalPax,
                Source = Strings.FlightListView_TypeFilter_TypeName_ScheduledFlights,
                PPSName = GetPPSNameWithUserName(user),
                User = user,
                RouteName = f.RouteName,
                RouteKey = f.RouteKey,
                LegacyItem = f,
                FlightLogId = f.FlightLogId,
                AutoMan = f.AUTOMAN,
                SchFlightGuid = f.SchGuidId
            });
            return item;
        }

        /// <summary>
        /// Resolves the call sign for a legacy record and stores it in the record's ATCCallsign as
        /// well, so the record and the returned value agree.
        /// </summary>
        private string getATCCallsign(IUser user, LegacyFlightListItem flight)
        {
            flight.ATCCallsign = getATCCallsign(user, flight.Ident, flight.ATCCallsign, flight.Adep, flight.Dest, flight.SchTimeDep, Guid.Parse(flight.SchGuidId));
            return flight.ATCCallsign;
        }

        /// <summary>
        /// Asks the user's call-sign manager, registered on first use, for the call sign of a
        /// flight number, departure airport and departure time, with an empty registration. The
        /// given ATCCallsign is kept only when it is non-empty and the manager returns the flight
        /// number itself; any other result replaces it. For flight number "AB123" and given "ABC9",
        /// an answer of "AB123" keeps "ABC9", while an answer of "ABC123" is returned instead.
        /// </summary>
        private string getATCCallsign(IUser user, string flightNumber, string ATCCallsign, string departureAirportICAOCode,
            string destinationAirportICAOCode, DateTime departureTime, Guid gufi)
        {
            var userKey = user.UserName.UserName;
            if(!m_ATCCallsignManagerList.ContainsKey(userKey))
            {
                var atccallsignManager = ASConfiguration.EApplication.UserInstance(user).ATCCallsignManager;
                m_ATCCallsignManagerList.Add(userKey, atccallsignManager);
            }
            var tempString = ATCCallsign;
            var callSignSpec = new ATCCallSignSpecification(flightNumber, //db FlightNumber
                                                departureAirportICAOCode,//db DepartureICAO
                                                departureTime,//db DepartureTime
                                                "");//db AircraftRegistration
            var resASC = m_ATCCallsignManagerList[userKey].GetATCCallsign(callSignSpec, true);
            if (!flightNumber.Equals(resASC) || string.IsNullOrEmpty(ATCCallsign))
            {
                tempString = resASC;
            }

            return tempString;
        }

        /// <summary>
        /// Looks the aircraft up in the repository registered under the user's name and returns its
        /// type as EAircraftType; no repository, an unknown aircraft or a type of another class
        /// gives null.
        /// </summary>
        private EAircraftType getAircraftTypeFromId(IUser user, string aircraftId)
        {
            EAircraftType aircraftType = null;

            if (String.IsNullOrWhiteSpace(aircraftId) && user == null)
            {
                return aircraftType;
            }

            IEAircraft aircraft = null;
            var userKey = user.UserName.UserName;

            if (m_AircraftRepositoryList.ContainsKey(userKey))
            {
                aircraft = m_AircraftRepositoryList[userKey].GetAircraft(aircraftId);
            }

            if (aircraft == null)
            {
                return aircraftType;
            }

            aircraftType = aircraft.Type as EAircraftType;

            return aircraftType;
        }

        private ASMass getMassFromDouble(double massValue, IMassUnit massUnit)
        {
            return ASMass.Create(massValue, massUnit);
        }

        /// <summary>
        /// Same lookup as getAircraftTypeFromId, returning the aircraft type's weight unit, or null
        /// when the user has no repository or the aircraft is unknown.
        /// </summary>
        private IMassUnit getMassUnitFromAircraft(IUser user, string aircraftId)
        {
            IMassUnit massUnit = null;

            if (String.IsNullOrEmpty(aircraftId) && user == null)
            {
                return massUnit;
            }

            IEAircraft aircraft = null;
            var userKey = user.UserName.UserName;

            if (m_AircraftRepositoryList.ContainsKey(userKey))
            {
                aircraft = m_AircraftRepositoryList[userKey].GetAircraft(aircraftId);
            }

            if (aircraft == null)
            {
                return massUnit;
            }

            massUnit = aircraft.Type.WeightUnit;

            return massUnit;
        }

        #endregion

        /// <summary>
        /// Will update the flight status of a given flight  based on flight status values from CrewBriefing and AMEXSY
        /// <param name="flights">Flight List</param>
        /// <param name="AMEXSYFlights">AMEXSY Flight List</param>
        /// <param name="CrewBriefingFlights">CrewBriefing Flight List</param>
        /// </summary>
        private void UpdateFlightsStatus(IEnumerable<FlightItem> flights, Dictionary<string, FPLListItem> AMEXSYFlights, Dictionary<string, FlightItem> CrewBriefingFlights, List<OptimizedRoute> optRoutes)
        {
            // Runs the three status passes on every flight in this order: AMEXSY, crew briefing,
            // route optimization. Each pass returns early for items lacking ident, departure,
            // destination or STD, and when the AMEXSY or crew-briefing dictionary it depends on is
            // null.
            foreach (var item in flights)
            {
                setAMEXSYStatus(item, AMEXSYFlights);
                setCBStatus(item, CrewBriefingFlights);
                setRouteOptStatus(item, CrewBriefingFlights, optRoutes);
            }
        }

        /// <summary>
        /// Sets the Crew Briefing status images and descriptions based on data can CrewBriefingFlights
        /// </summary>
        /// <param name="item">current selected crewBriefing flight item</param>
        /// <param name="CrewBriefingFlights">CrewBriefing Flight List</param>
        /// <returns>nothing</returns>
        private void setCBStatus(FlightItem item, Dictionary<string, FlightItem> CrewBriefingFlights)
        {
            if (item == null)
            {
                return;
            }

            // Flights missing ident, departure or destination, or with an unset STD of
            // DateTime.MinValue, cannot form a matching key and keep their crew-briefing columns
            // as they are.
            bool hasIdentADEP = !string.IsNullOrEmpty(item.Ident) && !string.IsNullOrEmpty(item.Adep) && !string.IsNullOrEmpty(item.Dest);

            if (!hasIdentADEP || item.STD == DateTime.MinValue)
            {
                return;
            }

            if (CrewBriefingFlights == null)
            {
                return;
            }

            var magicString = getMagicString(item);
            // A flight counts as crew briefing when it came from that source itself or its
            // composite key is in the crew-briefing dictionary. It is shown as uploaded only when
            // a flight log id exists on the item or its legacy record; the upload time is appended
            // from the matching entry when it parses, and a recalculation swaps the icon and
            // appends the recalculation time or just 'Recalculated'.
            if (item.Source == Strings.FlightListView_TypeFilter_TypeName_CrewBriefing || CrewBriefingFlights.ContainsKey(magicString))
            {
                if (!string.IsNullOrEmpty(item.FlightLogId) || (item.LegacyItem != null && !string.IsNullOrEmpty(item.LegacyItem.FlightLogId)))
                {
                    item.CBStatusText = Strings.FlightListView_CBStatus_Uploaded;
                    item.CBImage = BitmapLoader.Instance.LoadImageSource("CB.ico", ImageCategory.ColoredBitmap24x24);

                    if (CrewBriefingFlights != null && CrewBriefingFlights.ContainsKey(magicString))
                    {
                        DateTime uploadTime = getUploadTimeFromString(CrewBriefingFlights[magicString].LegacyItem.CBLogUploadTime);
                        if (uploadTime > DateTime.MinValue)
                        {
                            item.CBStatusText = $"{item.CBStatusText} (Time: {uploadTime.ToString("yyyy-MM-dd HH:mm")})";
                        }
                    }

                    if (item.HasFlightBeenRecalculated)
                    {
                        item.CBImage = BitmapLoader.Instance.LoadImageSource("CB Recalced.ico", ImageCategory.ColoredBitmap24x24);
                        DateTime recalcTime = getUploadTimeFromString(item.RecalcTime);
                        if (recalcTime > DateTime.MinValue)
                        {
                            item.CBStatusText = item.CBStatusText + " - Recalculated at " + recalcTime.ToString("yyyy-MM-dd HH:mm");
                        }
                        else
                        {
                            item.CBStatusText = item.CBStatusText + " - Recalculated";
                        }
                    }
                }

                // handle download info
                string DLName = item.LegacyItem.CBLogDownloadedBy;
                string DLTime = item.LegacyItem.CBLogDownloadedTime;
                if (string.IsNullOrEmpty(DLName))
                {
                    if ( CrewBriefingFlights != null )
                        if (CrewBriefingFlights.ContainsKey(magicString))
                        {
                            item.LegacyItem.CBLogDownloadedBy = CrewBriefingFlights[magicString].LegacyItem.CBLogDownloadedBy;
                            item.LegacyItem.CBLogDownloadedTime = CrewBriefingFlights[magicString].LegacyItem.CBLogDownloadedTime;
                        }
                }
                var DLTimedt = getUploadTimeFromString(item.LegacyItem.CBLogDownloadedTime);

                if (!string.IsNullOrEmpty(item.LegacyItem.CBLogDownloadedBy) && DLTimedt > DateTime.MinValue)
                {
                    item.CBStatusText = $"Latest downloaded from CrewBriefing at {DLTimedt.ToString("yyyy-MM-dd HH:mm")} by {item.LegacyItem.CBLogDownloadedBy} ";
                    if (item.HasFlightBeenRecalculated)
                    {
                        item.CBImage = BitmapLoader.Instance.LoadImageSource("CB Recalced Downloaded.ico", ImageCategory.ColoredBitmap24x24);
                        DateTime recalcTime = getUploadTimeFromString(item.RecalcTime);
                        if (recalcTime > DateTime.MinValue)
                        {
                            item.CBStatusText = item.CBStatusText + " - Recalculated at " + recalcTime.ToString("yyyy-MM-dd HH:mm");
                        }
                        else
                        {
                            item.CBStatusText = item.CBStatusText + " - Recalculated";
                        }
                    }
                    else
                    {
                        item.CBImage = BitmapLoader.Instance.LoadImageSource("CB downloaded.ico", ImageCategory.ColoredBitmap24x24);
                    }
                }

                // A frozen image is read-only and can be used by the UI thread even though it was
                // created on the loading worker.
                if (item.CBImage != null)
                    item.CBImage.Freeze();
            }
        }

        /// <summary>
        /// Parses compact timestamps of 12 to 14 characters as yyyyMMddHHmm, reading seconds only
        /// when the text is exactly 14 characters long, so a 13-character value gets seconds 0 and
        /// its last character is ignored. Any other length or a non-numeric field returns
        /// DateTime.MinValue, which callers treat as no time; numbers that parse but are out of
        /// range, such as month 13, make the DateTime constructor throw
        /// ArgumentOutOfRangeException.
        /// </summary>
        private DateTime getUploadTimeFromString(string uploadTimeValue)
        {
            var date = DateTime.MinValue;
            if (string.IsNullOrEmpty(uploadTimeValue))
            {
                return date;
            }
            if (uploadTimeValue.Length < 12 || uploadTimeValue.Length > 14)
            {
                return date;
            }
            int year;
            if (!int.TryParse(uploadTimeValue.Substring(0, 4), out year))
            {
                return date;
            }
            int month;
            if (!int.TryParse(uploadTimeValue.Substring(4, 2), out month))
            {
                return date;
            }
            int day;
            if (!int.TryParse(uploadTimeValue.Substring(6, 2), out day))
            {
                return date;
            }
            int hour;
            if (!int.TryParse(uploadTimeValue.Substring(8, 2), out hour))
            {
                return date;
            }
            int minute;
            if (!int.TryParse(uploadTimeValue.Substring(10, 2), out minute))
            {
                return date;
            }
            int second = 0;
            if (uploadTimeValue.Length == 14)
            {
                if (!int.TryParse(uploadTimeValue.Substring(12, 2), out second))
                {
                    return date;
                }
            }

            date = new DateTime(year, month, day, hour, minute, second);
            return date;
        }

        /// <summary>
        /// Sets the AMXSY status images and descriptions based on data can AMEXSYFlights
        /// </summary>
        /// <param name="item">current selected flight item</param>
        /// <param name="AMEXSYFlights">AMEXSY Flight List</param>
        /// <returns>nothing</returns>
        private void setAMEXSYStatus(FlightItem item, Dictionary<string, FPLListItem> AMEXSYFlights)
        {
            if (item == null)
            {
                return;
            }

            bool hasIdentADEP = !string.IsNullOrEmpty(item.Ident) && !string.IsNullOrEmpty(item.Adep) && !string.IsNullOrEmpty(item.Dest);

            if (!hasIdentADEP || item.STD == DateTime.MinValue)
            {
                return;
            }

            if (AMEXSYFlights == null)
            {
                return;
            }

            // A key match marks the flight as uploaded, and the icon and text then depend only on
            // whether the crew-briefing and AMEXSY route keys differ. Flights without a match keep
            // whatever AMEXSY fields they had.
            var magicString = getMagicString(item);
            if (AMEXSYFlights.ContainsKey(magicString))
            {
                item.IsUploadedToAmexsy = true;

                var amexsyFlight = AMEXSYFlights[magicString];

                item.IsCBRouteKeyDifferentFromAMEXSYRouteKey = getIsCBRouteKeyDifferentFromAMEXSYRouteKey(item, amexsyFlight);

                if (item.IsCBRouteKeyDifferentFromAMEXSYRouteKey)
                {
                    item.AMEXSYImage = BitmapLoader.Instance.LoadImageSource("amexsywarning.ico", ImageCategory.ColoredBitmap24x24);
                    item.AMEXSYImage.Freeze();
                    item.AMEXSYStatusText = "Sent to AMEXSY - Warning: Difference between Flightlog route (OFP) and filed ATC route (AMEXSY)";
                }
                else if (item.IsUploadedToAmexsy)
                {
                    item.AMEXSYImage = BitmapLoader.Instance.LoadImageSource("mail.ico", ImageCategory.ColoredBitmap24x24);
                    item.AMEXSYImage.Freeze();
                    item.AMEXSYStatusText = "Sent to AMEXSY";
                }
                else
                {
                    item.AMEXSYImage = null;
                }
            }
        }

        /// <summary>
        /// Determines if the route key set for a CrewBriefing flight is different than the route keyu set for an AMEXSY flight
        /// </summary>
        /// <param name="cbFlight">CrewBriefing flight item</param>
        /// <param name="amexsyFlight">Amexsy FPLListItem</param>
        /// <returns>true if both route keys are set and differ</returns>
        private bool getIsCBRouteKeyDifferentFromAMEXSYRouteKey(FlightItem cbFlight, FPLListItem amexsyFlight)
        {
            if (cbFlight == null || amexsyFlight == null)
            {
                return false;
            }

            // An empty key on either side counts as no difference, so a flight without a route key
            // never shows the warning, while keys "R1" and "R2" do.
            if (String.IsNullOrEmpty(cbFlight.RouteKey) || String.IsNullOrEmpty(amexsyFlight.RouteKey))
            {
                return false;
            }

            return (cbFlight.RouteKey != amexsyFlight.RouteKey);
        }

        /// <summary>
        /// Creates a unique string used to compare data with external systems using Identify, Departure Airport, Destination Airport and Time of Departure
        /// </summary>
        /// <param name="item">currently selected Flightitem</param>
        /// <returns>string with values seperated by "-"</returns>
        private string getMagicString(FlightItem item)
        {
            // STD is written as yyyyMMddHHmm, to the minute, so a FlightItem and an AMEXSY plan
            // only share a key when the plan's SchTimeDep text has that same form.
            var ret = string.Format(MagicStringFormat, new object[] {
                item.Ident,
                item.Adep,
                item.Dest,
                item.STD.ToString("yyyyMMddHHmm")});

            return ret;
        }
        /// <summary>
        /// Creates a unique string used to compare data with external systems using Identify, Departure Airport, Destination Airport and Time of Departure
        /// </summary>
        /// <param name="item">currently selected FPLListItem</param>
        /// <returns>string with values seperated by "-"</returns>
        private string getMagicString(FPLListItem item)
        {
            // The AMEXSY overload uses FLTNumber, the filed ATC departure and destination and
            // SchTimeDep exactly as given, without reformatting.
            var ret = string.Format(MagicStringFormat, new object[] {
                item.FLTNumber,
                item.ATCDep,
                item.ATCDest,
                item.SchTimeDep});

            return ret;
        }
        #endregion

        #region ToFlightSpec

        /// <summary>
        /// Four parts joined by '-': identifier, departure, destination and departure time.
        /// </summary>
        private const string MagicStringFormat = "{0}-{1}-{2}-{3}";

        /// <summary>
        /// Converts a FlightItem to a EFlightSpecification
        /// </summary>
        /// <returns>
        /// EFlightSpecification object
        /// </returns>
        public EFlightSpecification ToFlightSpec(FlightItem item, bool createClone = false)
        {
            // Crew-briefing items are first replaced by a freshly fetched copy, and the rest of
            // the method works on that copy; the caller's own variable is not changed, so the
            // event subscriptions callers make stay on the item from the list.
            item = UpdateItemWithDataFromCrewBriefingUploadedFlight(item);
            EFlightSpecification flightSpec = null;
            IUser user = item.User;

            // The flight is rebuilt from its legacy FLT text: the file is read from that text, its
            // ATCId is overwritten with the list item's call sign, and its Gufi is either the
            // item's or, for a clone, a new one.
            var fltfilecontent = LegacyFlightListMethods.GetFLTFileContent(item.LegacyItem);
            VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation.FLTFileReader flteReader = new VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation.FLTFileReader();
            VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation.FLTFile fltFile = flteReader.GetFLTFileFromString(fltfilecontent);
            fltFile.ATCId = item.ATCId;

            if (createClone)
            {
                fltFile.Gufi = Guid.NewGuid().ToString();
            }
            else
            {
                fltFile.Gufi = item.Gufi.ToString();
            }

            // Only scheduled flights carry the URF military id and URF id into the FLT file.
            if (item.Source.Equals(Strings.FlightListView_TypeFilter_TypeName_ScheduledFlights))
            {
                fltFile.URFMilitaryId = item.URFMilitaryId;
                fltFile.URFId = item.URFId;
            }

            MFlightFLTLoader loader = new MFlightFLTLoader(user);
            // Validation errors become exceptions whose message contains 'ErrorCode: n' and
            // 'ErrorString: ...' lines, the format the calling actions search for when building
            // their message boxes; n is the error code's integer value.
            FlightSpecificationErrorResult errorResult = loader.ValidateFLTFile(fltFile, item.Source, out flightSpec);
            if (errorResult.ErrorOccurred)
            {
                throw new Exception($@"Error converting FLT to flightspecification{Environment.NewLine}ErrorCode: {(int) errorResult.ErrorCode}{Environment.NewLine}ErrorString: {errorResult.ErrorString}");
            }
            // A failing taxi recalculation is only reported and logged; the specification is still
            // validated and returned.
            try
            {
                var taxiManager = ASConfiguration.EApplication.UserInstance(user).TaxiManager;
                taxiManager.Recalculate(flightSpec);
            }
            catch (Exception e)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "An error occurred during calculation of taxi.", flightSpec?.UniqueId);
                var log = ASLogManager.Instance.GetLogger(typeof(FlightListViewModel));
                log.CriticalError("An error occurred during calculation of taxi.", e);
            }
            ValidateFlightSpec(flightSpec, ref errorResult);
            if (errorResult.ErrorOccurred)
            {
                throw new Exception($@"Error validating flightspecification{Environment.NewLine}ErrorCode: {(int) errorResult.ErrorCode}{Environment.NewLine}ErrorString: {errorResult.ErrorString}");
            }
            // CrewBriefingId is copied after validation, and a clone additionally gets
            // SetUniqueValuesUploadedToCrewBriefing called on it.
            flightSpec.CrewBriefingId = item.CrewBriefingId;
            if (createClone)
            {
                flightSpec.SetUniqueValuesUploadedToCrewBriefing();
            }
            return flightSpec;
        }

        /// <summary>
        /// Checks a freshly loaded specification. An invalid flight level is reported and replaced
        /// by the initial level MFlightLevelCalculator computes for the departure and destination,
        /// marked as system-set, with ShouldInitializeFlightlevel set after SetFlightLevel. If the
        /// specification is still invalid, errorResult gets the GENERAL code and the generic
        /// invalid-specification text, which ToFlightSpec turns into an exception.
        /// </summary>
        private void ValidateFlightSpec(EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            var specification = flightSpec;
            if (specification != null && !specification.IsValidFlightLevel(flightSpec.Flightlevel))
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, $"Flightlevel {flightSpec?.Flightlevel} is not valid - setting flightlevel to calculated initial flightlevel", flightSpec?.UniqueId);
                m_Log.Debug("Setting FL of flight by invoking MFlightLevelCalculator.GetInitialFlightlevel");
                var flightlevel = MFlightLevelCalculator.GetInitialFlightlevel(flightSpec, flightSpec.DepartureAirport, flightSpec.DestinationAirport, false);
                flightSpec.SetFlightLevel(flightlevel, EFlightLevelSource.System);
                m_Log.Debug("Setting ShouldInitializeFlightlevel to true");
                flightSpec.ShouldInitializeFlightlevel = true;
            }

            if (!flightSpec.IsValid)
            {
                var errorString = flightSpec.GetValidationError();
                errorResult.ErrorCode = FlightSpecificationErrorCode.GENERAL;
                errorResult.ErrorString = FlightSpecificationErrorTexts.FlightSpecificationIsInvalid;
                errorResult.ErrorOccurred = true;
            }
        }

        #endregion

        #region Filter Related Properties

        /// <summary>
        /// RibbonItems
        /// </summary>
        public ObservableCollection<ASRibbonContextPageGroup> RibbonItems
        {
            get
            {
                return _ribbonItems;
            }
            set
            {
                _ribbonItems = value;
                RaisePropertyChanged(() => RibbonItems);
            }
        }

        /// <summary>
        /// Initializes Ribbon items
        /// </summary>
        private void InitializeRibbon()
        {
            // The period types must exist before the ribbon is built, because
            // CreateItemsFilterGroup hands PeriodFilterTypes to the period combo box.
            InitializePeriodFilterTypes();

            var RibbonCollection = new ObservableCollection<ASRibbonContextPageGroup>();
            RibbonCollection.Add(CreateMainPageGroup());
            RibbonItems = RibbonCollection;
        }

        /// <summary>
        /// Creates the main page group for the ribbon 
        /// </summary>
        /// <returns>The main page group</returns>
        private ASRibbonContextPageGroup CreateMainPageGroup()
        {
            var pageGroup = new ASRibbonContextPageGroup();
            pageGroup.ContextColor = Colors.LightGreen;
            pageGroup.Header = "Flight List";

            //Create Flight Planning Page
            pageGroup.Pages.Add(CreateFlightPlanningPage());

            return pageGroup;
        }

        /// <summary>
        /// Creates the ribbon Flight Planning Page
        /// </summary>
        /// <returns>The flight planning page</returns>
        private ARibbonPage CreateFlightPlanningPage()
        {
            var page = new ARibbonPage(RibbonStringResources.Ribbon_FlightPlanningPage, true);
            page.Text = "Flight List";

            page.Groups.Add(CreateItemsFilterGroup());

            return page;
        }


        private ObservableCollection<string> m_TypeFilters;
        public ObservableCollection<string> TypeFilters
        {
            get
            {
                return m_TypeFilters;
            }
        }

        /// <summary>
        /// Builds the ribbon filter group with two combo boxes whose selections are bound two-way,
        /// by property path, to this object's SelectedTypeFilter and SelectedPeriodFilterType.
        /// </summary>
        private ARibbonGroup CreateItemsFilterGroup()
        {
            Binding filterBinding = new Binding("SelectedTypeFilter");
            filterBinding.Mode = BindingMode.TwoWay;
            filterBinding.Source = this;
            Binding periodBinding = new Binding("SelectedPeriodFilterType");
            periodBinding.Mode = BindingMode.TwoWay;
            periodBinding.Source = this;

            // Items filter
            var itemsFilterCombo = new ASRibbonComboBox();
            itemsFilterCombo.Items = TypeFilters;
            itemsFilterCombo.SelectedItemBinding = filterBinding;
            itemsFilterCombo.Text = "Type Filters";
            
            // Period Filter
            var periodFilterCombo = new ASRibbonComboBox();
            periodFilterCombo.Items = PeriodFilterTypes;
            periodFilterCombo.SelectedItemBinding = periodBinding;
            periodFilterCombo.Text = "Period Filters";

            var filterGroup = new ARibbonGroup("Flight Filters");
            filterGroup.Items.Add(itemsFilterCombo);
            filterGroup.Items.Add(periodFilterCombo);

            return filterGroup;
        }

        private ObservableCollection<string> m_PeriodFilterTypes;
        public ObservableCollection<string> PeriodFilterTypes
        {
            get
            {
                return m_PeriodFilterTypes;
            }
        }

        private string m_SelectedPeriodFilterType;
        /// <summary>
        /// Switches the period from the ribbon. Blank values are ignored, and any other value must
        /// be one of the six descriptions registered in InitializePeriodFilterTypes or the lookup
        /// throws KeyNotFoundException. Unlike the PeriodFilter setter, this writes m_PeriodFilter
        /// directly, so m_Source is kept and the next Items read only re-filters the flights
        /// already loaded; the period is still saved as the startup period.
        /// </summary>
        public string SelectedPeriodFilterType
        {
            get
            {
                return m_SelectedPeriodFilterType;
            }
            set
            {
                if (string.IsNullOrWhiteSpace(value))
                {
                    return;
                }

                m_SelectedPeriodFilterType = value;
                RaisePropertyChanged(() => SelectedPeriodFilterType);

                var filter = m_PeriodFilterTypesDictionary[value];

                m_PeriodFilter = UpdatePeriodFilterItem(filter);
                ApplyFilter();
                SetStartupFilterPeriod(m_PeriodFilter);
            }
        }

        /// <summary>
        /// Initializes the Period Filter types
        /// </summary>
        private void InitializePeriodFilterTypes()
        {
            // Registers six ribbon periods, each as a display string and as a DateTimeFilterItem
            // keyed by the same description, then selects 'any period'. The query with
            // DefaultIfEmpty yields that same description either way, so the ribbon always starts
            // on the open range.
            m_PeriodFilterTypes = new ObservableCollection<string>();
            m_PeriodFilterTypesDictionary = new Dictionary<string, DateTimeFilterItem>();


            m_PeriodFilterTypes.Add(Strings.FlightListView_PeriodFilterDescriptor_AnyPeriod);
            m_PeriodFilterTypes.Add(Strings.FlightListView_PeriodFilterDescriptor_Prev2Next6Hrs);
            m_PeriodFilterTypes.Add(Strings.FlightListView_PeriodFilterDescriptor_Today);
            m_PeriodFilterTypes.Add(Strings.FlightListView_PeriodFilterDescriptor_Tomorrow);
            m_PeriodFilterTypes.Add(Strings.FlightListView_PeriodFilterDescriptor_Next24Hrs);            
            m_PeriodFilterTypes.Add(Strings.FlightListView_PeriodFilterDescriptor_Last7Days);

            var filter1 = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_AnyPeriod);
            var filter2 = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Prev2Next6Hrs);
            var filter3 = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Today);
            var filter4 = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Tomorrow);
            var filter5 = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Next24Hrs);
            var filter6 = new DateTimeFilterItem(Strings.FlightListView_PeriodFilterDescriptor_Last7Days);
            m_PeriodFilterTypesDictionary[filter1.Description] = filter1;
            m_PeriodFilterTypesDictionary[filter2.Description] = filter2;
            m_PeriodFilterTypesDictionary[filter3.Description] = filter3;
            m_PeriodFilterTypesDictionary[filter4.Description] = filter4;
            m_PeriodFilterTypesDictionary[filter5.Description] = filter5;
            m_PeriodFilterTypesDictionary[filter6.Description] = filter6;

            SelectedPeriodFilterType = m_PeriodFilterTypes.Where(e => e == Strings.FlightListView_PeriodFilterDescriptor_AnyPeriod).DefaultIfEmpty(Strings.FlightListView_PeriodFilterDescriptor_AnyPeriod).First();
        }


        #endregion

        #region Custom Module Implementation
        //custom field to micmic similar module, this way, we can show user flights associated with this module, based on either company or a selected/filtered user
        public IUserDependentModule m_module { get; set; }

        #endregion

        #region Filter Accounts


        private UserFilterItem m_UserFilter;
        /// <summary>
        /// Gets or sets the user filter; setting it logs in the user and adds it to the selected users
        /// </summary>
        public UserFilterItem UserFilter
        {
            // The getter returns null whatever was chosen, so a bound selector shows no current
            // selection after each pick.
            get
            {
                return null;
            }
            set
            {
                if (value == null)
                {
                    return;
                }

                // The account is added only after the login succeeds: SetUserFilter is installed
                // as the login callback before PerformLogIn starts.
                m_UserFilter = value;
                LogInViewModel.AfterSuccessfullLogIn = SetUserFilter;
                LogInViewModel.PerformLogIn(m_UserFilter.User, true);
            }
        }

        /// <summary>
        /// Runs after a successful login: moves the chosen account into SelectedUsers, saves the
        /// selection and raises both account lists. The flight list itself is not reloaded here.
        /// </summary>
        private void SetUserFilter()
        {
            if (m_UserFilter == null)
            {
                return;
            }

            AddUserFilterDescriptor(m_UserFilter);
            SetStartupFilterAccounts(SelectedUsers);
            RaisePropertyChanged(() => UnSelectedUsers);
            RaisePropertyChanged(() => SelectedUsers);
        }

        private List<UserFilterItem> m_InstalledUsers;
        /// <summary>
        /// Gets or sets the installed users
        /// </summary>
        /// <value>
        /// Installed user filter items
        /// </value>
        public List<UserFilterItem> InstalledUsers
        {
            get
            {
                return m_InstalledUsers;
            }
            set
            {
                if (value == null)
                {
                    return;
                }
                m_InstalledUsers = value;
                RaisePropertyChanged(() => InstalledUsers);
            }
        }
        private ObservableCollection<UserFilterItem> m_SelectedUsers;
        /// <summary>
        /// Gets or sets the selected users
        /// </summary>
        /// <value>
        /// Selected user filter items
        /// </value>
        public ObservableCollection<UserFilterItem> SelectedUsers
        {
            get
            {
                return m_SelectedUsers;
            }
            set
            {
                if (value == null)
                {
                    return;
                }

                m_SelectedUsers = value;
                RaisePropertyChanged(() => SelectedUsers);
            }
        }

        /// <summary>
        /// Saves the selected account names except the module's own user, compared
        /// case-insensitively; that account is selected again anyway by
        /// InitializeUserFilterDescriptors. Any exception is logged as critical and not rethrown.
        /// </summary>
        private void SetStartupFilterAccounts(ObservableCollection<UserFilterItem> users)
        {
            try
            {
                var Array = users.Select(x => x.UserName)
                                .Where(x => !String.Equals(AssociatedUser.UserName.UserName, x, StringComparison.InvariantCultureIgnoreCase))
                                .ToArray();
                var sdrcfg = new System.Collections.Specialized.StringCollection();
                sdrcfg.AddRange(Array);
                Properties.Settings.Default.FlightList_Selected_Accounts = sdrcfg;
                SaveSettings();
            }
            catch (Exception exc)
            {
                ASLog log = ASLogManager.Instance.GetLogger(typeof(FlightListViewModel));
                log.CriticalError("Cannot save configuration for selected accounts.", exc);
            }
        }

        private ObservableCollection<UserFilterItem> m_UnSelectedUsers;
        /// <summary>
        /// Gets or sets the unselected users
        /// </summary>
        /// <value>
        /// Unselected user filter items
        /// </value>
        public ObservableCollection<UserFilterItem> UnSelectedUsers
        {
            get
            {
                return m_UnSelectedUsers;
            }
            set
            {
                if (value == null)
                {
                    return;
                }
                m_UnSelectedUsers = value;
                RaisePropertyChanged(() => UnSelectedUsers);
            }
        }

        /// <summary>
        /// Rebuilds the three account lists from all installed users. OrderByDescending on 'is the
        /// associated user' puts the module's own account first; that account is always selected,
        /// and any other is selected only when its name is in the saved
        /// FlightList_Selected_Accounts collection. The second UserFilterItem argument is false
        /// only for the module's own account. Saving the result drops names of accounts that are no
        /// longer installed.
        /// </summary>
        private void InitializeUserFilterDescriptors()
        {
            InstalledUsers = new List<UserFilterItem>();
            SelectedUsers = new ObservableCollection<UserFilterItem>();
            UnSelectedUsers = new ObservableCollection<UserFilterItem>();

            var accountList = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().OrderByDescending(user => AssociatedUser.Equals(user));

            var selectedAccounts = Properties.Settings.Default.FlightList_Selected_Accounts;
            foreach (var user in accountList)
            {
                var userFilterItem = new UserFilterItem(user, !AssociatedUser.Equals(user));
                InstalledUsers.Add(userFilterItem);
                if (AssociatedUser.Equals(user) || selectedAccounts.Contains(user.UserName.UserName))
                {
                    AddUserFilterDescriptor(userFilterItem);
                }
                else
                {
                    RemoveUserFilterDescriptor(userFilterItem);
                }
            }
            SetStartupFilterAccounts(SelectedUsers);
        }
        /// <summary>
        /// Selecting an account also registers its aircraft repository and call-sign manager; an
        /// account already selected is not added twice, as judged by UserFilterItem equality.
        /// </summary>
        private void AddUserFilterDescriptor(UserFilterItem item)
        {
            if (!SelectedUsers.Contains(item))
            {
                SelectedUsers.Add(item);
                AddRepository(item);
            }
            if (UnSelectedUsers.Contains(item))
            {
                UnSelectedUsers.Remove(item);
            }

        }

        /// <summary>
        /// Deselecting removes the account's repository and call-sign manager, so GetAircraft
        /// returns null for its flights afterwards; the unselected list is then replaced by a copy
        /// sorted by user name, which raises its change notification.
        /// </summary>
        private void RemoveUserFilterDescriptor(UserFilterItem item)
        {
            if (SelectedUsers.Contains(item))
            {
                RemoveRepository(item);
                SelectedUsers.Remove(item);
            }
            if (!UnSelectedUsers.Contains(item))
            {
                UnSelectedUsers.Add(item);
                UnSelectedUsers = OrderUnSelectedUsers();
            }
        }

        private ObservableCollection<UserFilterItem> OrderUnSelectedUsers()
        {
            ObservableCollection<UserFilterItem> unSelectedDesc = new ObservableCollection<UserFilterItem>();
            var items = UnSelectedUsers.OrderBy(x => x.User.UserName.UserName);
            foreach (var item in items)
            {
                unSelectedDesc.Add(item);
            }

            return unSelectedDesc;
        }

        /// <summary>
        /// Entries are keyed by UserFilterItem.UserName, while GetAircraft, getATCCallsign and the
        /// aircraft lookups build their keys from User.UserName.UserName, so both must give the
        /// same text for an account's entries to be found.
        /// </summary>
        private void AddRepository(UserFilterItem userItem)
        {
            var user = userItem.User;
            var userKey = userItem.UserName;
            if (!m_AircraftRepositoryList.ContainsKey(userKey))
            {
                var acRepostory = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
                m_AircraftRepositoryList.Add(userKey, acRepostory);
            }
            if (!m_ATCCallsignManagerList.ContainsKey(userKey))
            {
                var atccallsignManager = ASConfiguration.EApplication.UserInstance(user).ATCCallsignManager;
                m_ATCCallsignManagerList.Add(userKey, atccallsignManager);
            }
        }

        private void RemoveRepository(UserFilterItem userItem)
        {
            var user = userItem.User;
            var userKey = userItem.UserName;
            if (m_AircraftRepositoryList.ContainsKey(userKey))
            {
                m_AircraftRepositoryList.Remove(userKey);
            }
            if (m_ATCCallsignManagerList.ContainsKey(userKey))
            {
                m_ATCCallsignManagerList.Remove(userKey);
            }
        }

        /// <summary>
        /// Returns null when the item's user has no repository here, as for accounts not currently
        /// selected, or when the repository does not know the item's ACFT id.
        /// </summary>
        private IEAircraft GetAircraft(FlightItem item)
        {
            IEAircraft aircraft = null;
            string userKey = item.User.UserName.UserName;
            if (m_AircraftRepositoryList.ContainsKey(userKey))
            {
                aircraft = m_AircraftRepositoryList[userKey].GetAircraft(item.ACFT);
            }
            return aircraft;
        }
        #endregion

        /// <summary>
        /// Formats the account label as 'account name (user name)', for example 'Main (user1)'.
        /// </summary>
        private string GetPPSNameWithUserName(IUser user)
        {
            return string.Format("{0} ({1})", user.CurrentAccount.Name, user.UserName.UserName);
        }

        private RelayCommand<UserFilterItem> m_RemoveSelectedUserCommand;
        public RelayCommand<UserFilterItem> RemoveSelectedUserCommand
        {
            get
            {
                if (m_RemoveSelectedUserCommand == null)
                {
                    m_RemoveSelectedUserCommand = new RelayCommand<UserFilterItem>(item => RemoveSelectedUser(item));
                }

                return m_RemoveSelectedUserCommand;
            }
        }

        /// <summary>
        /// Deselects an account and saves the selection. Flights already loaded for that account
        /// stay in m_Source until the next reload, and their aircraft lookups return null because
        /// the account's repository was removed.
        /// </summary>
        private void RemoveSelectedUser(UserFilterItem item)
        {
            RemoveUserFilterDescriptor(item);
            SetStartupFilterAccounts(SelectedUsers);
            RaisePropertyChanged(() => UnSelectedUsers);
            RaisePropertyChanged(() => SelectedUsers);
        }

        /// <summary>
        /// Crew-briefing items are recognised by comparing Source with "CREWBRIEFING" ignoring case
        /// and are then fetched again as a single flight by account name and Gufi; other items are
        /// returned as they are.
        /// </summary>
        private FlightItem UpdateItemWithDataFromCrewBriefingUploadedFlight(FlightItem item)
        {
            if (item.Source.Equals("CREWBRIEFING", StringComparison.InvariantCultureIgnoreCase))
            {
                return FlightListItemHandler.GetSingleCrewBriefingFlight(item.User.CurrentAccount.Name, item.Gufi, this, item.User, m_AircraftRepositoryList, m_RouteOptimizationStatusCodes, m_RouteOptimizationResultCodes);

            }
            else
                return item;
        }

        #region Route Optimization

        /// <summary>
        /// Code tables loaded by InitializeRouteOptimization; null until then, which lookups such
        /// as GetRouteOptimizationValueUnitName answer with nothing found.
        /// </summary>
        private List<RouteOptimizationStatusCode> m_RouteOptimizationStatusCodes;
        private List<RouteOptimizationResultCode> m_RouteOptimizationResultCodes;
        private List<RouteOptimizationUnit> m_RouteOptimizationUnits;
        /// <summary>
        /// Worker and timer are created together by InitializeRouteOptimization and stay null when
        /// no selected account is licensed or setup failed.
        /// </summary>
        private BackgroundWorker m_RouteOptimizationBackgroundWorker;
        private Timer m_RouteOptimizationTimer;
        /// <summary>
        /// Set only after the tables, the worker and the timer all exist, so a failed attempt is
        /// tried again on the next call.
        /// </summary>
        private bool m_RouteOptimizationInitialized;
        /// <summary>
        /// Serialises the setup threads that every refresh starts.
        /// </summary>
        private readonly object m_RouteOptimizationLock = new object();

        /// <summary>
        /// Starts a background thread that performs route-optimization setup once. Under the lock,
        /// and only when a selected account is licensed and setup has not yet succeeded, it loads
        /// the unit, status and result tables, creates the worker and creates the timer with the
        /// configured interval. A System.Timers.Timer starts disabled, so it ticks only after
        /// EnableRouteOptimizationTimer. Exceptions are logged as warnings and leave the flag
        /// unset.
        /// </summary>
        private void InitializeRouteOptimization()
        {
            var thread = new Thread(new ThreadStart(() =>
            {
                try
                {
                    lock (m_RouteOptimizationLock)
                    {
                        // Only read status, results and units once to speed up loading of list
                        if (IsRouteOptimizationLicensed && !m_RouteOptimizationInitialized)
                        {
                            using (var service = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                            {
                                m_RouteOptimizationUnits = service.GetRouteOptimizationUnits().ToList();

                                m_RouteOptimizationStatusCodes = service.GetRouteOptimizationStatusCodes().ToList();
                                m_RouteOptimizationResultCodes = service.GetRouteOptimizationResultCodes().ToList();
                            }

                            m_RouteOptimizationBackgroundWorker = new BackgroundWorker();
                            m_RouteOptimizationBackgroundWorker.DoWork += m_RouteOptimizationBackgroundWorker_DoWork;

                            m_RouteOptimizationTimer = new Timer()
                            {
                                Interval = GetRouteOptimizationTimerInterval(),
                            };
                            m_RouteOptimizationTimer.Elapsed += m_RouteOptimizationTimer_Elapsed;

                            m_RouteOptimizationInitialized = true;
                        }
                    }
                }
                catch (Exception exc)
                {
                    ASLog log = ASLogManager.Instance.GetLogger(typeof(FlightListViewModel));
                    log.Warning("Unable to init route optimization", exc);
                }
            }));

            // A background thread does not keep the process alive at exit, and the Guid suffix
            // gives each setup thread a distinct name.
            thread.IsBackground = true;
            thread.Name = "RouteOptimizationInitThread" + Guid.NewGuid().ToString();
            thread.Start();
        }

        /// <summary>
        /// Returns the unit name for a KPI unit id, or an empty string before the units are loaded
        /// or for an unknown id.
        /// </summary>
        public string GetRouteOptimizationValueUnitName(int unitId)
        {
            if (m_RouteOptimizationUnits == null)
            {
                return string.Empty;
            }

            var unit = m_RouteOptimizationUnits.FirstOrDefault(u => u.Id == unitId);
            if (unit == null)
            {
                return string.Empty;
            }

            return unit.Name;
        }

        /// <summary>
        /// Reads the refresh interval in minutes from the app setting
        /// FlightList_RouteOptimization_RefreshIntervalMinutes and returns milliseconds. A missing,
        /// non-numeric, zero or negative value gives 5 minutes, 300000 ms, while "10" gives 600000
        /// ms. The product is computed in int, so it is exact only up to 35791 minutes.
        /// </summary>
        private double GetRouteOptimizationTimerInterval()
        {
            var value = ConfigurationManager.AppSettings["FlightList_RouteOptimization_RefreshIntervalMinutes"];
            if (string.IsNullOrEmpty(value))
            {
                return 60000 * 5;
            }

            int intValue = 5;
            if (!int.TryParse(value, out intValue))
            {
                return 60000 * 5;
            }

            if (intValue <= 0)
            {
                return 60000 * 5;
            }

            return intValue * 60 * 1000;
        }

        /// <summary>
        /// System.Timers.Timer raises Elapsed on a pool thread; the busy check keeps RunWorkerAsync
        /// from being called on a running worker, which would throw InvalidOperationException.
        /// </summary>
        private void m_RouteOptimizationTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            if (!m_RouteOptimizationBackgroundWorker.IsBusy)
            {
                m_RouteOptimizationBackgroundWorker.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Periodic pass over the loaded list that keeps route-optimization notifications current.
        /// It returns at once while a main refresh holds IsBusy, re-reads the interval, fetches
        /// optimized routes for all selected users and looks at crew-briefing flights only. A
        /// flight with a positive CrewBriefingId whose route shows an improvement gets a
        /// notification once; any other such flight has its route data cleared. Flights without a
        /// positive id, and cleared ones, lose the notification if they have one.
        /// </summary>
        private void m_RouteOptimizationBackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            if (IsBusy) return;

            m_Log.Debug("m_RouteOptimizationBackgroundWorker is running");

            // This is to make sure we always refresh according to plan and refresh timeout
            m_RouteOptimizationTimer.Interval = GetRouteOptimizationTimerInterval();

            //Doing web service for all users instead of one             
            var optimizedRoutesList = getOptimizedRoutesList();

            foreach (var flightItem in m_Source)
            {                
                bool shouldRemoveNotificationItem = false;

                if (flightItem == null)
                {
                    continue;
                }                    

                if (flightItem.Source != Strings.FlightListView_TypeFilter_TypeName_CrewBriefing)
                {
                    continue;
                }                    

                if (flightItem.CrewBriefingId > 0)
                {
                    var user = flightItem.User;

                    // Routes are looked up by the flight's user name in the dictionary just
                    // fetched, which getOptimizedRoutesList fills with an entry for each selected
                    // user.
                    var user_optRoutes = optimizedRoutesList[user.UserName.UserName];
                    var optRoute = user_optRoutes.FirstOrDefault(r => r.FlightLogId == flightItem.CrewBriefingId);                

                    if (ShouldShowRouteOptimizationNotification(optRoute))
                    {
                        if (!flightItem.ContainsNotificationItemOfType(typeof(FlightListRouteOptimizationNotificationItem)))
                        {
                            m_Log.Debug($"Adding FlightListRouteOptimizationNotificationItem for FlightItem: {flightItem.ATCId}-{flightItem.Adep}-{flightItem.Dest}-{flightItem.STD}");
                            flightItem.RouteOptimizationStatus = optRoute.Status;
                            // RouteOptimizationResult must be set before the notification is
                            // built, because GetRouteOptimizationNotificationItem picks its image
                            // from that property.
                            flightItem.RouteOptimizationResult = optRoute.Result;
                            flightItem.AddNotificationItem(GetRouteOptimizationNotificationItem(flightItem));
                            flightItem.RouteOptimizationKPIValues = optRoute.KPIValues;
                            flightItem.RouteOptimizationATCRoute = optRoute.ATCRoute;
                            flightItem.RouteOptimizationTrigger = optRoute.Trigger;
                        }
                    }
                    else
                    {
                        flightItem.ClearRouteOptimizationData();
                        shouldRemoveNotificationItem = true;
                    }
                }
                else
                {
                    shouldRemoveNotificationItem = true;
                }

                if (flightItem.NumberOfNotificationItems > 0 && shouldRemoveNotificationItem)
                {
                    m_Log.Debug($"Removing FlightListRouteOptimizationNotificationItem for FlightItem: {flightItem.ATCId}-{flightItem.Adep}-{flightItem.Dest}-{flightItem.STD}");
                    flightItem.RemoveNotificationItem(typeof(FlightListRouteOptimizationNotificationItem));
                }
            }

            m_Log.Debug("m_RouteOptimizationBackgroundWorker completed");
        }

        /// <summary>
        /// Determines if a Flight List Route Optimization Notification should be added based on the result returned by PPS to CrewBriefing
        /// </summary>
        /// <param name="optRoute">Optimized Route object that as response from PPS to CrewBriefing</param>
        /// <returns>true if route optimization notification should be shown, otherwise false</returns>
        public bool ShouldShowRouteOptimizationNotification( OptimizedRoute optRoute )
        {
            // A missing route or result means no notification; otherwise the status and result ids
            // are passed to the overload below.
            if( optRoute == null || optRoute.Result == null )
                return false;            

            return ShouldShowRouteOptimizationNotification(optRoute.Status.Id, optRoute.Result.Id);            
        }

        /// <summary>
        /// Result code 3 is the one treated as an improvement.
        /// </summary>
        public bool IsRouteOptimizationImprovement(int resultCode)
        {
            return (resultCode == 3);
        }

        /// <summary>
        /// Result code 2 is the one treated as an insignificant improvement.
        /// </summary>
        public bool IsRouteOptimizationInsignificantImprovement(int resultCode)
        {
            return (resultCode == 2);
        }

        /// <summary>
        /// Determines if a Flight List Route Optimization Notification should be added based on the status and result codes  returned by PPS to CrewBriefing
        /// </summary>
        /// <param name="statusCode">Route Optimization Status returned by PPS to CrewBriefing</param>
        /// <param name="resultCode">Route Optimization Result returned by PPS to CrewBriefing</param>
        /// <returns>true if route optimization notification should be shown, otherwise false</returns>
        public bool ShouldShowRouteOptimizationNotification(int statusCode, int resultCode)
        {                        
            // True for result codes 3 and 2; with result code 1, for example, no notification is
            // shown.
            return ( IsRouteOptimizationImprovement(resultCode) || IsRouteOptimizationInsignificantImprovement(resultCode) );
        }

        /// <summary>
        /// Disables the route optimization timer
        /// </summary>
        private void DisableRouteOptimizationTimer()
        {
            // Does nothing while the timer has not been created yet.
            if (m_RouteOptimizationTimer != null)
            {
                m_RouteOptimizationTimer.Enabled = false;
            }
        }

        /// <summary>
        /// Enables the route optimization timer
        /// </summary>
        private void EnableRouteOptimizationTimer()
        {
            if (m_RouteOptimizationTimer != null)
            {
                m_RouteOptimizationTimer.Enabled = true;
            }
        }

        /// <summary>
        /// Looks a result code up by id; null before the code tables are loaded or when no entry
        /// has that id.
        /// </summary>
        private RouteOptimizationResultCode GetRouteOptimizationResultFromId(int resultId)
        {
            if (m_RouteOptimizationResultCodes == null)
                return null;

            return (from r in m_RouteOptimizationResultCodes
                    where r.Id == resultId
                    select r).FirstOrDefault();
        }

        /// <summary>
        /// Looks a status code up by id; null before the code tables are loaded or when no entry
        /// has that id.
        /// </summary>
        private RouteOptimizationStatusCode GetRouteOptimizationStatusFromId(int statusId)
        {
            if (m_RouteOptimizationStatusCodes == null)
                return null;

            return (from s in m_RouteOptimizationStatusCodes
                    where s.Id == statusId
                    select s).FirstOrDefault();
        }

        /// <summary>
        /// Adds the route-optimization notification while a list is being built. It needs the item
        /// to carry a status and result already and runs only for items with ident, airports, STD
        /// and a crew-briefing dictionary. When the result warrants a notification, the KPI values,
        /// ATC route and trigger are copied from the route whose FlightLogId equals the item's
        /// CrewBriefingId if one exists, the notification is added and its images are frozen for
        /// the UI thread.
        /// </summary>
        private void setRouteOptStatus( FlightItem item, Dictionary<string, FlightItem> CrewBriefingFlights, List<OptimizedRoute> optRoutes )
        {
            if (item == null)
            {
                return;
            }

            bool hasIdentADEP = !string.IsNullOrEmpty(item.Ident) && !string.IsNullOrEmpty(item.Adep) && !string.IsNullOrEmpty(item.Dest);

            if (!hasIdentADEP || item.STD == DateTime.MinValue)
            {
                return;
            }

            if (CrewBriefingFlights == null)
            {
                return;
            }

            if (item.RouteOptimizationStatus != null && item.RouteOptimizationResult != null)
            {
                if (ShouldShowRouteOptimizationNotification(item.RouteOptimizationStatus.Id, item.RouteOptimizationResult.Id))
                {
                    var optRoute = optRoutes.FirstOrDefault(r => r.FlightLogId == item.CrewBriefingId);
                    if (optRoute != null)
                    {
                        item.RouteOptimizationKPIValues = optRoute.KPIValues;
                        item.RouteOptimizationATCRoute = optRoute.ATCRoute;
                        item.RouteOptimizationTrigger = optRoute.Trigger;
                    }

                    item.AddNotificationItem(GetRouteOptimizationNotificationItem(item));
                    item.FreezeNotificationImages();
                }
            }
        }

        /// <summary>
        /// Chooses the notification look: result code 3 gets the route-available image and text,
        /// every other code the below-threshold image and the insignificant-improvement text.
        /// </summary>
        public FlightListRouteOptimizationNotificationItem GetRouteOptimizationNotificationItem(RouteOptimizationResultCode result)
        {            
            if (IsRouteOptimizationImprovement(result.Id))
            {
                return new FlightListRouteOptimizationNotificationItem()
                {
                    Image = BitmapLoader.Instance.LoadImageSource("Dynamically-Optimized-Route-Available.png", ImageCategory.ColoredBitmap24x24),
                    ToolTipText = Strings.FlightListView_RouteOptimizationAvaliable
                };
            }

            return new FlightListRouteOptimizationNotificationItem()
            {
                Image = BitmapLoader.Instance.LoadImageSource("Dynamically-Optimized-Route-Available-below-threshold.png", ImageCategory.ColoredBitmap24x24),
                ToolTipText = Strings.FlightListView_RouteOptimizationInsignificantImprovement
            };
        }

        /// <summary>
        /// Uses the result already stored on the item, so the item's RouteOptimizationResult must
        /// be set first.
        /// </summary>
        public FlightListRouteOptimizationNotificationItem GetRouteOptimizationNotificationItem(FlightItem item)
        {
            return GetRouteOptimizationNotificationItem(item.RouteOptimizationResult);
        }

        /// <summary>
        /// Reflects the license of the module's own account, whereas IsRouteOptimizationLicensed
        /// checks all selected accounts.
        /// </summary>
        public bool IsRouteOptimizationAvailable
        {
            get
            {
                bool available = IsRouteOptimizationAvailableForUser(m_User);
                return available;
            }
        }

        /// <summary>
        /// Asks MRouteOptimizationManager whether the user's current account is licensed.
        /// </summary>
        private bool IsRouteOptimizationAvailableForUser(IUser user)
        {
            return MRouteOptimizationManager.Instance.IsLicensed(user.CurrentAccount);
        }



        /// <summary>
        /// This makes sure ie. Route optimization code does not call web service for every flight. This is to improve performance.
        /// However this is a question about number of people and their accounts. So if we have multiple accounts selected, route optization might slow down the flight loading.
        /// </summary>
        private bool IsRouteOptimizationLicensed 
        {   
            get
            {
                bool foundFirst = false;
                // True when any selected account is licensed; after the first licensed one no
                // further license checks are made, and with no selected accounts the result is
                // false.
                foreach (var userFlightFilter in SelectedUsers)
                {
                    var user = userFlightFilter.User;
                    if (!foundFirst) // only need to find first
                        foundFirst = IsRouteOptimizationAvailableForUser(user);
                }                
                return foundFirst;
            }
        }

        #region New WEB_Service

        /// <summary>
        /// Fetches optimized routes for every selected user, giving unlicensed users an empty list
        /// so each selected user has an entry; a repeated user name overwrites the earlier entry.
        /// Nothing is caught here, so a service failure reaches the caller: in getFlightItemList it
        /// empties the whole flight list, and in the route-optimization worker it ends that pass.
        /// </summary>
        private Dictionary<string, List<OptimizedRoute>> getOptimizedRoutesList()
        {
            Dictionary<string, List<OptimizedRoute>> optimizedRoutesList = new Dictionary<string, List<OptimizedRoute>>();
            foreach (var userFlightFilter in SelectedUsers)
            {
                var user = userFlightFilter.User;
                var userKey = userFlightFilter.UserName;
                List<OptimizedRoute> routesList = new List<OptimizedRoute>();
                if (IsRouteOptimizationAvailableForUser(user))
                {
                    using (IPPSToCrewBriefingService service = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                    {
                        routesList = service.GetOptimizedRoutesList(user).ToList();
                    }
                }
                if (optimizedRoutesList.ContainsKey(userKey))
                {
                    optimizedRoutesList[userKey] = routesList;
                }
                else
                {
                    optimizedRoutesList.Add(userKey, routesList);
                }
            }
            return optimizedRoutesList;
        }

        #endregion
        #endregion

        #region Dispose

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected virtual void Dispose( bool disposing )
        {
            // Only the disposing path releases anything: both workers, the timer, the collection
            // view and the shared flight data controller. Event handlers are not detached here;
            // OnClose does that.
            if( disposing )
            {
                m_RouteOptimizationBackgroundWorker?.Dispose();
                m_RouteOptimizationTimer?.Dispose();
                m_Items?.Dispose();
                m_BackgroundWorker?.Dispose();
                flightDataController?.Dispose();
            }
        }

        /// <summary>
        /// Releases all resource used by the <see cref="SelnoTix.FlightList.FlightListViewModel"/> object.
        /// </summary>
        /// <remarks>Call <see cref="Dispose"/> when you are finished using the <see cref="SelnoTix.FlightList.FlightListViewModel"/>. The <see cref="Dispose"/> method leaves the
        /// <see cref="SelnoTix.FlightList.FlightListViewModel"/> in an unusable state. After calling <see cref="Dispose"/>, you must release all references to the
        /// <see cref="SelnoTix.FlightList.FlightListViewModel"/> so the garbage collector can reclaim the memory that the <see cref="SelnoTix.FlightList.FlightListViewModel"/> was occupying.</remarks>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
