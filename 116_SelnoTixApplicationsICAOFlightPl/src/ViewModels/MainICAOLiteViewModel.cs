/*
 * A view model backs an ICAO flight plan form around one flight specification, m_FlightSpec. Most
 * property setters write the edited value into that specification, raise their own change
 * notification, and then ask m_ATCViewModel to refresh the ATC message preview, so the preview
 * follows each edit. The constructors run the same chain of initializers, then subscribe a handler
 * that re-queries command availability whenever any property changes. Visibility properties for
 * the equipment, other-info and route selectors also drive focus flags, so focus returns to the
 * owning control when a selector closes. OnClose releases the ribbon and then the child view
 * models.
 */
#region namespaces

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Media.Imaging;
using SelnoTix.Applications.ICAOFlightPlanningLite.Enums;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.UIUtilities.ASEquipmentsSelector;
using SelnoTix.UIUtilities.ASOtherInfoSelector;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASErrorHandling;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Ioc;
using GalaSoft.MvvmLight.Threading;
using Telerik.Windows.Controls;
using Strings = SelnoTix.Applications.ICAOFlightPlanningLite.Strings;

#endregion namespaces

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels {
    public partial class MainICAOLiteViewModel : ASMainViewModelBase, IDisposable {
        /// <summary>
        /// Both auto-validation options start switched on.
        /// </summary>
        private bool isAutoValidationChecked = true;
        private bool isAutoValNotificationsChecked = true;
        /// <summary>
        /// Exposed read-only through MessageType. No assignment to it appears here.
        /// </summary>
        private string messageType;
        private string m_Equipments_A_Code;
        private string m_Equipments_B_Code;
        private string m_LevelEmptyContent;
        private string m_LevelBoxMask;
        private string m_DepAirportSearchString;
        private string m_DestAirportSearchString;
        private string m_ALT1AirportSearchString;
        private string m_ALT2AirportSearchString;
        private string m_PersonsOnBoard;
        private int m_DinghiesNumber;
        private int m_DinghiesCapacity;
        private int m_MaxFlightLevelLength;
        private string m_DinghiesColour;
        private string m_Route;
        /// <summary>
        /// One flag for each of the four airport lists, kept separately per list.
        /// </summary>
        private bool m_ShouldIncludeVFRAirportsInDestAirportList;
        private bool m_ShouldIncludeVFRAirportsInDepAirportList;
        private bool m_ShouldIncludeVFRAirportsInALT1AirportList;
        private bool m_ShouldIncludeVFRAirportsInALT2AirportList;
        private bool isSurvivalEquipmentsChecked;
        private bool isPolarChecked;
        private bool isDessertChecked;
        private bool isMaritimeChecked;
        private bool isJungleChecked;
        private bool isJacketsChecked;
        private bool is_J_LightChecked;
        private bool is_J_FlouresChecked;
        private bool is_J_UHFChecked;
        private bool is_J_VHFChecked;
        private bool isDinghiesChecked;
        private bool isCoverEnabled;
        private bool isDinghiesNumberEnabled;
        private bool isDinghiesCapacityEnabled;
        private bool isDinghiesColourEnabled;
        private bool isPersonsTBNChecked;
        private bool isEquipTextBoxFocused_A;
        private bool isEquipTextBoxFocused_B;
        private bool isRouteSelectorButtonFocused;
        private bool isOtherInfoSelectorButtonFocused;
        private bool isNoOtherInfoSelected;
        private bool isBusy;
        private string m_LevelValue;
        private Visibility equipSelectorVisibility_A;
        private Visibility equipSelectorVisibility_B;
        private Visibility otherInfoSelectorVisibility;
        private Visibility routeWindowVisibility;
        private ObservableCollection<FlightRule> flightRulesCol;
        private ObservableCollection<WakeTurbulenceCategory> wakeTurbCol;
        private ObservableCollection<CruisingLevelUnit> levelUnits;
        private ObservableCollection<CruisingSpeedUnit> speedUnits;
        private ObservableCollection<TypeOfFlight> typeOfFlightCol;
        private ObservableCollection<ASOtherInfoItem> m_OtherInfoItems;
        private ObservableCollection<ASOtherInfoBigItem> m_OtherInfoBigItems;
        private ObservableCollection<ASRibbonContextPageGroup> _ribbonItems;
        /// <summary>
        /// The airport and equipment collections start out empty rather than null, so bindings can
        /// enumerate them before any data arrives.
        /// </summary>
        private ObservableCollection<NewAirportDisplayItem> m_alt1Airports = new ObservableCollection<NewAirportDisplayItem>();

        private ObservableCollection<NewAirportDisplayItem> m_adepairports = new ObservableCollection<NewAirportDisplayItem>();
        private ObservableCollection<NewAirportDisplayItem> m_destairports = new ObservableCollection<NewAirportDisplayItem>();
        private ObservableCollection<NewAirportDisplayItem> m_alt2airports = new ObservableCollection<NewAirportDisplayItem>();
        private ObservableCollection<NewAirportDisplayItem> m_daltairports = new ObservableCollection<NewAirportDisplayItem>();
        private ObservableCollection<ASEquipSelectorItem> m_Equipments_A = new ObservableCollection<ASEquipSelectorItem>();
        private ObservableCollection<ASEquipSelectorItem> m_Equipments_B = new ObservableCollection<ASEquipSelectorItem>();

        private readonly ASLog m_Log = ASLogManager.Instance.GetLogger(typeof(MainICAOLiteViewModel));
        /// <summary>
        /// Backing model for most properties below. Getters and setters dereference it and its
        /// nested ATCData and Aircraft objects without null checks, so it must be populated before
        /// any of those properties is read or written.
        /// </summary>
        private EDTOFlightSpecification m_FlightSpec;
        private EDTOFlightTimes m_FlightTimes;
        private EDTOFlightLog m_FlightLog;
        private NewAirportDisplayItem m_SelectedDepAirport;
        private NewAirportDisplayItem m_SelectedDestAirport;
        private NewAirportDisplayItem m_SelectedAlt1Airport;

        private NewAirportDisplayItem m_SelectedAlt2Airport;
        private ASOtherAirportItem m_OtherDepAirportItem;
        private ASOtherAirportItem m_OtherDestAirportItem;
        private ASOtherAirportItem m_OtherAltnAirportItem;
        private CruisingLevelUnit m_SelectedLevelUnit;
        private CruisingSpeedUnit m_SelectedSpeedUnit;
        private EUserAirport m_otherDepAirport;
        private EUserAirport m_otherDestAirport;
        private EUserAirport m_otherAltnAirport;

        private ATCViewModel m_ATCViewModel;
        private DispatchViewModel m_DispatchViewModel;
        private BannerViewModel m_BannerViewModel;
        private readonly object updateCalcLock = new object();
        private BitmapImage m_bigValidationFailureIcon;
        private BitmapImage m_bigValidationSuccessIcon;
        private System.Windows.Controls.Image m_smallValidationFailureIcon;
        private System.Windows.Controls.Image m_smallValidationSuccessIcon;

        private ASRibbonContextPageGroup m_RouteRibbonGroup;

        private ASRibbonContextPageGroup m_MainGroup;
        private BackgroundWorker m_BackgroundWorker;
        private AirportManager m_AirportManagerInstance;
        private IEnumerable<NavigationDatabase.Interfaces.IAirport> m_UserAirports;
        private AirportWeatherManager m_AirportWeatherManagerInstance;
        private RelayCommand<string> launchAirportInfoCommand;
        private RelayCommand m_PDFCommand;
        private RelayCommand m_ShowRouteCommand;
        private RelayCommand m_OpenEquipSelector_A_Command;
        private RelayCommand m_OpenEquipSelector_B_Command;
        private RelayCommand m_OpenOtherInfoSelectorCommand;
        private RelayCommand m_CopyShortATCCommand;
        private RelayCommand m_ValidateFlightCommand;

        /// <summary>
        /// Builds the form for a new flight. Only this overload calls DepartureDateToOtherInfo. The
        /// other two instead sync the preview route and the other-info selector items from the
        /// supplied log.
        /// </summary>
        public MainICAOLiteViewModel(IUserDependentModule module) : base(module) {
            InitializeICAOProperties();
            InitializeSelectors();
            InitializeFlightLog();
            InitializeViewModels();
            InitializeCommands();
            InitializeRibbon();
            DepartureDateToOtherInfo();
            InitializeBackgroundWorker();
            InitializeImages();
            PropertyChanged += MainICAOLiteViewModel_PropertyChanged;
        }

        /// <summary>
        /// Builds the form from an existing flight log. After the initializers have run, it copies
        /// the stored route into the ATC view model and parses the stored item 18 code into the
        /// selector items, so both match the loaded flight.
        /// </summary>
        public MainICAOLiteViewModel(IUserDependentModule module, EDTOFlightLog dtoFlightLog) : base(module) {
            InitializeICAOProperties();
            InitializeSelectors();
            InitializeFlightLog(dtoFlightLog);
            InitializeViewModels();
            InitializeCommands();
            InitializeRibbon();
            InitializeBackgroundWorker();
            InitializeImages();
            m_ATCViewModel.ATCRoute = Route;
            ASOtherInfoUtility.Instance.ParseOtherInfoCode(AllOtherInfoItems, OtherInfoCode);
            PropertyChanged += MainICAOLiteViewModel_PropertyChanged;
        }

        /// <summary>
        /// Same as the flight-log overload, but it also hands the AFTN addresses to the dispatch
        /// view model.
        /// </summary>
        public MainICAOLiteViewModel(IUserDependentModule module, EDTOFlightLog dtoFlightLog, IAFTNAddressesCollection aftnAddresses) : base(module) {
            InitializeICAOProperties();
            InitializeSelectors();
            InitializeFlightLog(dtoFlightLog);
            InitializeViewModels();
            InitializeCommands();
            InitializeRibbon();
            InitializeBackgroundWorker();
            InitializeImages();
            // The as cast gives null when the supplied collection is not an
            // AFTNAddressesCollection, and in that case the dispatch view model receives null.
            m_DispatchViewModel.AFTNAddresses = aftnAddresses as AFTNAddressesCollection;
            m_ATCViewModel.ATCRoute = Route;
            ASOtherInfoUtility.Instance.ParseOtherInfoCode(AllOtherInfoItems, OtherInfoCode);
            PropertyChanged += MainICAOLiteViewModel_PropertyChanged;
        }

        /// <summary>
        /// Raised for every property change on this view model. It makes the send, copy-short-ATC
        /// and validate buttons re-check CanExecute, so their enabled state follows the current
        /// form contents.
        /// </summary>
        private void MainICAOLiteViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e) {
            m_DispatchViewModel.SendToAmexsyCommand.RaiseCanExecuteChanged();
            m_CopyShortATCCommand.RaiseCanExecuteChanged();
            m_ValidateFlightCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// The ribbon is cleared before the base class closes. The child view models are closed
        /// afterwards, and each one is skipped if it is null.
        /// </summary>
        public override void OnClose() {
            RibbonItems = null;

            base.OnClose();

            var UIViewModels = new List<ASViewModelBase>() {m_BannerViewModel, m_ATCViewModel, m_DispatchViewModel};
            foreach (var item in UIViewModels) {
                if (item != null)
                    item.OnClose();
            }
        }

        /// <summary>
        /// The field is updated at once, but the notification is posted through the UI dispatcher
        /// with BeginInvoke. The setter can therefore be called from a background thread. The
        /// notification arrives asynchronously, so code can read the new value before bound
        /// controls hear of it.
        /// </summary>
        public bool IsBusy {
            get { return isBusy; }
            set {
                isBusy = value;
                DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() => RaisePropertyChanged(() => IsBusy)));
            }
        }

        public string Title => Strings.MainICAOFPLView_Title;

        /// <summary>
        /// Each read builds a new collection holding only the ATC preview item, so a binding
        /// receives a fresh instance every time it queries the property.
        /// </summary>
        public ObservableCollection<IPreviewItem> PreviewItems {
            get {
                var previewItems = new ObservableCollection<IPreviewItem>() {
                    m_ATCViewModel.PreviewItem
                };
                return previewItems;
            }
        }
        #region EFPLMessage

        /// <summary>
        /// The getter prefers the ATC route of the flight route object and falls back to m_Route
        /// only while no route object exists. The setter creates an EDTORoute when one is missing.
        /// For example, setting "DCT" on a spec with no route creates the route and stores "DCT"
        /// there, and later reads come from the route object.
        /// </summary>
        public string Route {
            get {
                if (m_FlightSpec.FlightRoute != null) {
                    return m_FlightSpec.FlightRoute.ATCRoute;
                }
                return m_Route;
            }

            set {
                m_Route = value;
                if (m_FlightSpec.FlightRoute == null) {
                    m_FlightSpec.FlightRoute = new EDTORoute();
                }
                m_FlightSpec.FlightRoute.ATCRoute = value;
                m_ATCViewModel.ATCRoute = value;
                m_ATCViewModel.RefreshPreview();
                RaisePropertyChanged(() => Route);
            }
        }

        public string MessageType => messageType;

        /// <summary>
        /// The getter returns the ATC callsign, or the flight number when the callsign is blank or
        /// whitespace. The setter writes one value to the flight number, tail number and callsign.
        /// After setting "ABC123", all three hold "ABC123" and the getter returns it.
        /// </summary>
        public string AircraftID {
            get {
                if (string.IsNullOrWhiteSpace(m_FlightSpec.ATCCallsign)) {
                    return m_FlightSpec.FLTNumber;
                }

                return m_FlightSpec.ATCCallsign;
            }

            set {
                m_FlightSpec.FLTNumber = value;
                m_FlightSpec.Aircraft.AircraftTailNumber = value;
                m_FlightSpec.ATCCallsign = value;
                RaisePropertyChanged(() => AircraftID);
                m_ATCViewModel.RefreshPreview();
            }
        }

        public ObservableCollection<FlightRule> FlightRules => flightRulesCol;

        public ObservableCollection<CruisingLevelUnit> LevelUnits => levelUnits;

        public ObservableCollection<CruisingSpeedUnit> SpeedUnits => speedUnits;

        public ObservableCollection<TypeOfFlight> TypesOfFlights => typeOfFlightCol;

        /// <summary>
        /// Converts between the ICAO FlightRule enum used by the view and the DTO flight rules
        /// stored in ATCData, in both directions, through the ToDTO/ToICAO helpers.
        /// </summary>
        public FlightRule SelectedFlightRule {
            set {
                m_FlightSpec.ATCData.FlightRules = ToDTOFlightRules(value);
                RaisePropertyChanged(() => SelectedFlightRule);
                m_ATCViewModel.RefreshPreview();
            }

            get { return ToICAOFlightRules(m_FlightSpec.ATCData.FlightRules); }
        }

        public TypeOfFlight SelectedFlightType {
            set {
                m_FlightSpec.ATCData.ATCFlightType = ToDTOFlightType(value);
                RaisePropertyChanged(() => SelectedFlightType);
                m_ATCViewModel.RefreshPreview();
            }

            get { return ToICAOTypeOfFlight(m_FlightSpec.ATCData.ATCFlightType); }
        }

        /// <summary>
        /// Writes the count to both the specification and its ATCData, but reads it back only from
        /// ATCData.
        /// </summary>
        public int NumOfFlights {
            set {
                m_FlightSpec.NumberOfAircrafts = value;
                m_FlightSpec.ATCData.NumberOfAircrafts = value;
                RaisePropertyChanged(() => NumOfFlights);
                m_ATCViewModel.RefreshPreview();
            }

            get { return m_FlightSpec.ATCData.NumberOfAircrafts; }
        }

        /// <summary>
        /// One value fills the ICAO id, the type name and the aircraft name. The getter returns
        /// only the ICAO id.
        /// </summary>
        public string AircraftType {
            set {
                m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId = value;
                m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType.AircraftTypeName = value;
                m_FlightSpec.Aircraft.AircraftName = value;
                RaisePropertyChanged(() => AircraftType);
                m_ATCViewModel.RefreshPreview();
            }

            get { return m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId; }
        }

        public ObservableCollection<WakeTurbulenceCategory> WakeTurbCats => wakeTurbCol;

        /// <summary>
        /// Stored on the aircraft type as the DTO wake turbulence category and converted back to
        /// the ICAO enum on read.
        /// </summary>
        public WakeTurbulenceCategory SelectedWakeTurb {
            set {
                m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory = ToDTOAircraftWakeTurbulenceCategory(value);
                RaisePropertyChanged(() => SelectedWakeTurb);
                m_ATCViewModel.RefreshPreview();
            }

            get {
                return ToICAOWakeTurbulenceCategory(m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType
                    .WakeTurbulenceCategory);
            }
        }

        /// <summary>
        /// Focus follows visibility. When the selector is hidden or collapsed,
        /// IsEquipSelectorFocused_A becomes true so the text box regains focus. When it is visible,
        /// the flag becomes false.
        /// </summary>
        public Visibility EquipSelectorVisibility_A {
            get => equipSelectorVisibility_A;

            set {
                equipSelectorVisibility_A = value;
                RaisePropertyChanged(() => EquipSelectorVisibility_A);
                IsEquipSelectorFocused_A = value == Visibility.Collapsed || value == Visibility.Hidden;
            }
        }

        public bool IsEquipSelectorFocused_A {
            get { return isEquipTextBoxFocused_A; }
            set {
                isEquipTextBoxFocused_A = value;
                RaisePropertyChanged(() => IsEquipSelectorFocused_A);
            }
        }

        /// <summary>
        /// Same visibility-to-focus rule as the A selector, applied to the B equipment selector.
        /// </summary>
        public Visibility EquipSelectorVisibility_B {
            get => equipSelectorVisibility_B;

            set {
                equipSelectorVisibility_B = value;
                RaisePropertyChanged(() => EquipSelectorVisibility_B);
                IsEquipSelectorFocused_B = value == Visibility.Collapsed || value == Visibility.Hidden;
            }
        }

        public bool IsEquipSelectorFocused_B {
            get { return isEquipTextBoxFocused_B; }
            set {
                isEquipTextBoxFocused_B = value;
                RaisePropertyChanged(() => IsEquipSelectorFocused_B);
            }
        }

        public ObservableCollection<ASEquipSelectorItem> Equipments_A {
            get { return m_Equipments_A; }
            set {
                m_Equipments_A = value;
                RaisePropertyChanged(() => Equipments_A);
            }
        }

        public ObservableCollection<ASEquipSelectorItem> Equipments_B {
            get { return m_Equipments_B; }
            set {
                m_Equipments_B = value;
                RaisePropertyChanged(() => Equipments_B);
            }
        }

        /// <summary>
        /// Besides storing the text, the code is pushed into the radio and navigation equipment of
        /// the aircraft. Notification is raised before that push, and the preview refresh comes
        /// after it.
        /// </summary>
        public string Equipments_A_Code {
            get => m_Equipments_A_Code;
            set {
                m_Equipments_A_Code = value;
                RaisePropertyChanged(() => Equipments_A_Code);
                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.SelectEquipments(value);
                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// Same as Equipments_A_Code, but the code is applied to the surveillance equipment.
        /// </summary>
        public string Equipments_B_Code {
            get => m_Equipments_B_Code;
            set {
                m_Equipments_B_Code = value;
                RaisePropertyChanged(() => Equipments_B_Code);
                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.SelectEquipments(value);
                m_ATCViewModel.RefreshPreview();
            }
        }

        public ObservableCollection<ASOtherInfoItem> OtherInfoItems {
            get => m_OtherInfoItems;

            set {
                m_OtherInfoItems = value;
                RaisePropertyChanged(() => OtherInfoItems);
            }
        }

        public ObservableCollection<ASOtherInfoBigItem> BigOtherInfoItems {
            get => m_OtherInfoBigItems;

            set {
                m_OtherInfoBigItems = value;
                RaisePropertyChanged(() => BigOtherInfoItems);
            }
        }

        /// <summary>
        /// Each read builds a new collection from the union of the small and big items. Union drops
        /// duplicates by default equality and throws if either source collection is null. Parsing a
        /// code into it changes the shared item objects, not this temporary collection.
        /// </summary>
        public ObservableCollection<ASOtherInfoItem> AllOtherInfoItems =>
            new ObservableCollection<ASOtherInfoItem>(OtherInfoItems.Union(BigOtherInfoItems));

        public bool IsNoOtherInfoSelected {
            get { return isNoOtherInfoSelected; }
            set {
                isNoOtherInfoSelected = value;
                RaisePropertyChanged(() => IsNoOtherInfoSelected);
            }
        }

        /// <summary>
        /// On opening, the code "0" marks that no other information is selected and skips parsing.
        /// Any other code is parsed into the items so the selector shows the current specification.
        /// The new visibility is stored and announced after that, and closing sets the focus flag
        /// back to the selector button.
        /// </summary>
        public Visibility OtherInfoSelectorVisibility {
            get => otherInfoSelectorVisibility;

            set {
                if (value == Visibility.Visible) {
                    if (OtherInfoCode == "0") { IsNoOtherInfoSelected = true; }
                    else {
                        IsNoOtherInfoSelected = false;
                        ASOtherInfoUtility.Instance.ParseOtherInfoCode(AllOtherInfoItems, OtherInfoCode);
                    }
                }

                otherInfoSelectorVisibility = value;
                RaisePropertyChanged(() => OtherInfoSelectorVisibility);
                IsOtherInfoSelectorButtonFocused = value == Visibility.Collapsed || value == Visibility.Hidden;
            }
        }

        public bool IsOtherInfoSelectorButtonFocused {
            get { return isOtherInfoSelectorButtonFocused; }
            set {
                isOtherInfoSelectorButtonFocused = value;
                RaisePropertyChanged(() => IsOtherInfoSelectorButtonFocused);
            }
        }

        /// <summary>
        /// Also shows or hides the route ribbon group with the same value and, on showing, selects
        /// its first page. First() throws if that group has no pages.
        /// </summary>
        public Visibility RouteWindowVisibility {
            get => routeWindowVisibility;

            set {
                routeWindowVisibility = value;
                RaisePropertyChanged(() => RouteWindowVisibility);
                IsRouteSelectorButtonFocused = value == Visibility.Collapsed || value == Visibility.Hidden;
                m_RouteRibbonGroup.Visibility = value;
                if (value == Visibility.Visible) m_RouteRibbonGroup.Pages.First().IsSelected = true;
            }
        }

        public bool IsRouteSelectorButtonFocused {
            get { return isRouteSelectorButtonFocused; }
            set {
                isRouteSelectorButtonFocused = value;
                RaisePropertyChanged(() => IsRouteSelectorButtonFocused);
            }
        }

        public DispatchViewModel DispatchViewModel => m_DispatchViewModel;
        #endregion EFPLMessage

        #region EFPLItemRelated
        /// <summary>
        /// EnforceOtherInfoChanges runs before the new value is stored. The field list is then
        /// rebuilt from the raw code, the raw item 18 code is kept alongside it, and the selector
        /// items are re-parsed so they match the new code.
        /// </summary>
        public string OtherInfoCode {
            get { return m_FlightSpec.ATCItem18Code; }
            set {
                EnforceOtherInfoChanges(true);
                m_FlightSpec.ATCData.ATCOtherItemFieldList = new EDTOATCOtherItemFieldList(value);
                m_FlightSpec.ATCItem18Code = value;
                ASOtherInfoUtility.Instance.ParseOtherInfoCode(AllOtherInfoItems, value);
                RaisePropertyChanged(() => OtherInfoCode);
                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// Follows the same steps as the OtherInfoCode setter, except that the caller chooses the
        /// argument for EnforceOtherInfoChanges and the selector items are not re-parsed.
        /// </summary>
        private void SetOtherInfoCode(string value, bool enableAutoZZZZAirports) {
            EnforceOtherInfoChanges(enableAutoZZZZAirports);
            m_FlightSpec.ATCData.ATCOtherItemFieldList = new EDTOATCOtherItemFieldList(value);
            m_FlightSpec.ATCItem18Code = value;
            RaisePropertyChanged(() => OtherInfoCode);
            m_ATCViewModel.RefreshPreview();
        }
        #endregion EFPLItemRelated
        #region Airport Related

        /// <summary>
        /// A new Lazy is built on every read. DepartureAirports is therefore evaluated on the first
        /// Value access of that instance, not when the property is read.
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyDepAirports {
            get {
                return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => DepartureAirports);
            }
        }
        /// <summary>
        /// Same deferred read as LazyDepAirports, applied to DestinationAirports.
        /// </summary>
        public Lazy<ObservableCollection<NewAirportDisplayItem>> LazyDestAirports {
            get {
                return new Lazy<ObservableCollection<NewAirportDisplayItem>>(() => DestinationAirports);
            }
        }

        #endregion Airport Related
    }
}
