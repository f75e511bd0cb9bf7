/*
 * Acts as the main window's view model: it tracks the current user and installed accounts, builds
 * the ribbon from built-in groups plus the module specifications that declare a ribbon launch
 * definition, and opens modules as tabs. OpenModule and CloseTab keep TabbedContentCollection and
 * m_openModules (open modules per runtime type) in step. SelectedTabContent decides the dynamic
 * ribbon and which tab view model drives the Save, Save As, Export As and Share commands. The
 * constructor loads users before it creates commands and the ribbon, then opens the start module;
 * user-dependent modules go through a login whose success callback opens the tab. Other members
 * report NAV and wind data status, launch external programs and web pages for a user, and build
 * diagnostic archives that are uploaded from worker threads.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.Configurations.UserRights;
using SelnoTix.Domain.DraftFlight;
using SelnoTix.Domain.DraftFlight.Entity;
using Infrastructure;
using Infrastructure.BaseClasses;
using SelnoTix.FlightPlanning;
using Infrastructure.Interfaces;
using SelnoTix.Foundation.ASWebServices;
using Ionic.Zip;
using Ionic.Zlib;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Configuration;
using System.Diagnostics;
using GalaSoft.MvvmLight.Messaging;
using GalaSoft.MvvmLight.Threading;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Controls;
using FlightPlanningSystem.Messages;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using System.Windows.Threading;
using DevExpress.Xpf.Bars;
using SelnoTix.UIUtilities.NavCycleSelector;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using System.IO;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.WelnoRex;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.Configurations.Exceptions;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASRoute;
using CErrorController;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.Domain.Configurations;
using StringResources = FlightPlanningSystem.StringResources;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using SelnoTix.UIInfrastructure.ViewModels;
using Unity;
using Unity.Resolution;

namespace FlightPlanningSystem.ViewModel
{
    /// <summary>
    /// Implements IObserver so the constructor can subscribe to the error controller's
    /// critical-exception event. Update acknowledges every notification by returning true without
    /// acting on it.
    /// </summary>
    public class MainViewModel : ASViewModelBase, IObserver
    {
        #region private members

        private const string UNIQUE_DEFAULT_NAME = "__unique__";

        /// <summary>
        /// Log instance used to create log lines in the log file.
        /// </summary>
        private readonly ASLog m_Log = ASLogManager.Instance.GetLogger(typeof(MainViewModel));

        /// <summary>
        /// The _currentdispatcher.
        /// </summary>
        private readonly Dispatcher _currentdispatcher;

        /// <summary>
        /// The m_ CB users.
        /// </summary>
        private ObservableCollection<ASInterfaces.UserInterfaces.IUser> m_CBUsers;

        /// <summary>
        /// The m_current account.
        /// </summary>
        private ASInterfaces.UserInterfaces.IAccount m_currentAccount;

        /// <summary>
        /// The m_ PPS names.
        /// </summary>
        private ObservableCollection<ASInterfaces.UserInterfaces.IAccount> m_PPSNames;

        /// <summary>
        /// Created for the current user by InitializeTempFileCleaner. It is replaced when the user
        /// changes or an error report finishes, and stays null when there is no current user or
        /// creation throws.
        /// </summary>
        private TempFileCleaner m_TempFileCleaner;

        /// <summary>
        /// The _m_list of commands.
        /// </summary>
        private readonly List<RelayCommand<ASInterfaces.UserInterfaces.IUser>> _m_ListOfCommands = null;

        /// <summary>
        /// Backing flag for ShouldShowWelcomeWindow. It starts true, so the welcome view is visible
        /// at launch until CloseWelcomeWindowCommand clears it.
        /// </summary>
        private bool m_ShouldShowWelcomeWindow = true;

        /// <summary>
        /// The first time.
        /// </summary>
        private bool firstTime;

        private bool hideNavBar;

        private RelayCommand m_ShowWelcomeWindowCommand;
        private RelayCommand m_CloseWelcomeWindowCommand;

        /// <summary>
        /// Maps an application event identifier to the handlers that module specifications
        /// registered for it. RegisterApplicationEventSubscriptions fills it once, and
        /// HandleApplicationEvent reads it, running the handlers in registration order.
        /// </summary>
        private Dictionary<string, List<Action<object, IApplicationEvent>>> m_EventSubscriptions = new Dictionary<string, List<Action<object, IApplicationEvent>>>();

        ASLog m_log = ASLogManager.Instance.GetLogger(typeof(MainViewModel));
        /// <summary>
        /// Module specifications resolved from the container and sorted by descending
        /// OrderPriority; InitConstantPageSource rebuilds the list each time it runs.
        /// </summary>
        List<IModuleSpecification> _moduleSpecs = new List<IModuleSpecification>();
        /// <summary>
        /// Holds the specification-and-user pairs that per-user child ribbon buttons use as command
        /// parameters; CreateAndAddModuleOpenSpec adds the entries.
        /// </summary>
        readonly List<ModuleOpenSpecificationObject> _moduleOpenSpecs = new List<ModuleOpenSpecificationObject>();

        /// <summary>
        /// Pairs a user-dependent module specification with the user that a child ribbon button
        /// should open it for. A RelayCommand&lt;IModuleSpecification&gt; parameter can carry only
        /// the specification, so the user needs this wrapper.
        /// </summary>
        private class ModuleOpenSpecificationObject
        {
            public IModuleSpecification ModuleSpecificatin { get; set; }
            public ASInterfaces.UserInterfaces.IUser User { get; set; }
        }

        private ObservableCollection<PPSMessage> m_PPSMessages;

        /// <summary>
        /// Lazily built cache behind NavCycles. Nothing in this class resets it, so it lists the
        /// NAV data sets that were installed when NavCycles was first read.
        /// </summary>
        private ObservableCollection<NAVCycleViewItem> m_NavCycles;
        private ObservableCollection<UserControl> _tabbedContentCollection;
        private UserControl _selectedTabContent;
        private UserControl _selectedRibbon;
        private string m_BannerText;
        private bool m_showAbout;
        private ASRibbonPageGroup _constantPageSource;
        private ObservableCollection<ASRibbonContextPageGroup> _dynamicRibbonContent;
        private string _ribbonContextTitle;
        private bool m_CanClose;
        /// <summary>
        /// Open modules grouped by runtime type. OpenModule registers every module whose content is
        /// added as a tab, and CloseTab must find each closing tab's module in one of these lists.
        /// </summary>
        private Dictionary<Type, List<IModule>> m_openModules;
        private RelayCommand m_OpenCommand;
        private RelayCommand m_SaveCommand;
        private RelayCommand m_SaveAsCommand;
        private RelayCommand m_ExportAsCommand;
        private RelayCommand m_ShareCommand;

        #endregion private members

        #region Window state and NAV information

        public Window MainWindow { get; set; }

        public BarManager Bars { get; set; }

        public bool HideNavBar
        {
            get { return hideNavBar; }
            set
            {
                hideNavBar = value;
                RaisePropertyChanged(() => HideNavBar);
            }
        }

        /// <summary>
        /// Returns the item collection of the ASLoadHelper singleton, so progress entries added
        /// anywhere through that helper appear in this binding.
        /// </summary>
        public ObservableCollection<ASProgressItem> LoadingItems
        {
            get { return ASLoadHelper.Instance.Items; }
        }

        public bool ShouldShowWelcomeWindow
        {
            get { return m_ShouldShowWelcomeWindow; }
            private set
            {
                m_ShouldShowWelcomeWindow = value;
                RaisePropertyChanged("ShouldShowWelcomeWindow");
            }
        }

        /// <summary>
        /// Created on first read and then cached. Its can-execute returns true, so showing the
        /// welcome view is never disabled.
        /// </summary>
        public RelayCommand ShowWelcomeWindowCommand
        {
            get
            {
                if (m_ShowWelcomeWindowCommand == null)
                {
                    m_ShowWelcomeWindowCommand = new RelayCommand(ShowWelcomeWindow, ShowWelcomeWindow_CanExecute);
                }

                return m_ShowWelcomeWindowCommand;
            }
        }

        private void ShowWelcomeWindow()
        {
            ShouldShowWelcomeWindow = true;
        }

        private bool ShowWelcomeWindow_CanExecute()
        {
            return true;
        }

        /// <summary>
        /// Created on first read. It can execute only while ShouldShowWelcomeWindow is true, so
        /// closing an already hidden welcome view is disabled.
        /// </summary>
        public RelayCommand CloseWelcomeWindowCommand
        {
            get
            {
                if (m_CloseWelcomeWindowCommand == null)
                {
                    m_CloseWelcomeWindowCommand = new RelayCommand(CloseWelcomeWindow, CloseWelcomeWindow_CanExecute);
                }

                return m_CloseWelcomeWindowCommand;
            }
        }

        private void CloseWelcomeWindow()
        {
            ShouldShowWelcomeWindow = false;
        }

        private bool CloseWelcomeWindow_CanExecute()
        {
            return ShouldShowWelcomeWindow;
        }

        /// <summary>
        /// Asks the installed NAV data for the newest set valid at the current UTC time. Returns
        /// null when no NAV data is installed; the NAVData display properties then show an error
        /// text instead.
        /// </summary>
        private INAVDataSet GetCurrentNAV2DataSet()
        {
            var sets = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
            if (sets == null)
                return null;
            return sets.GetMostRecentValidNAVDataSet(DateTime.UtcNow, true);
        }

        /// <summary>
        /// On first read the collection is created holding one placeholder message, so a bound list
        /// is never empty at start.
        /// </summary>
        public ObservableCollection<PPSMessage> PPSMessages
        {
            get
            {
                if (m_PPSMessages == null)
                {
                    m_PPSMessages = new ObservableCollection<PPSMessage>();
                    m_PPSMessages.Add(new PPSMessage("No messages available"));
                }
                return m_PPSMessages;
            }
        }

        /// <summary>
        /// True only when the set picked as currently valid is also the most recently created of
        /// all installed sets that share its exact ValidFrom and ValidTo. Example: sets A and B
        /// cover the same window, A was created first and A is the one picked; B's later CreateDate
        /// makes this false.
        /// </summary>
        public bool IsNavDataSetLatest
        {
            get
            {
                var sets = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
                if (sets == null)
                    return false;

                var mostRecentValid = sets.GetMostRecentValidNAVDataSet(DateTime.UtcNow, true);
                if (mostRecentValid == null)
                    return false;

                // Collects every installed set with exactly the same validity window as the picked
                // set; an empty result counts as not latest.
                var sameCycleSets = sets.GetAllNAVDataSets().Where(n => n.ValidFrom == mostRecentValid.ValidFrom && n.ValidTo == mostRecentValid.ValidTo).ToList();
                if (sameCycleSets == null || !sameCycleSets.Any())
                    return false;

                // Sorting ascending by CreateDate makes Last() the newest build of that cycle. The
                // comparison is by Name, not by reference.
                return sameCycleSets.OrderBy(d => d.CreateDate).Last().Name == mostRecentValid.Name;
            }
        }

        /// <summary>
        /// The current data set's name in upper invariant case, or the error text when no valid set
        /// exists.
        /// </summary>
        public string NAVDataProductionCycle
        {
            get
            {
                var currentDataset = GetCurrentNAV2DataSet();
                if (currentDataset == null)
                    return "ERROR! NO NAV DATASET FOUND!";
                return currentDataset.Name.ToUpperInvariant();
            }
        }

        /// <summary>
        /// Queries the navigation handler for the current UTC time. Any failure is logged at debug
        /// level and yields an empty string, so the binding never receives an exception.
        /// </summary>
        public string NAVDataProductionVersion
        {
            get
            {
                var version = string.Empty;
                try
                {
                    version = NavigationDataManagerAccessor.Instance(DateTime.UtcNow, true).NavigationHandler.GetNavigationDatabaseProductionToolVersion();
                }
                catch (Exception ex)
                {
                    m_Log.DebugFormat("An error occurred getting the Navigation Database Production Tool version from the NAV database: {0}", ex.ToString());
                }
                return version;
            }
        }

        /// <summary>
        /// Long-date text of the current set's CreateDate. The next two properties format ValidFrom
        /// and ValidTo the same way and fall back to the same error text.
        /// </summary>
        public string NAVDataCreateDate
        {
            get
            {
                var currentDataset = GetCurrentNAV2DataSet();
                if (currentDataset == null)
                    return "ERROR! NO NAV DATASET FOUND!";
                return currentDataset.CreateDate.ToLongDateString();
            }
        }

        public string NAVDataValidFromDate
        {
            get
            {
                var currentDataset = GetCurrentNAV2DataSet();
                if (currentDataset == null)
                    return "ERROR! NO NAV DATASET FOUND!";
                return currentDataset.ValidFrom.ToLongDateString();
            }
        }

        public string NAVDataValidToDate
        {
            get
            {
                var currentDataset = GetCurrentNAV2DataSet();
                if (currentDataset == null)
                    return "ERROR! NO NAV DATASET FOUND!";
                return currentDataset.ValidTo.ToLongDateString();
            }
        }

        /// <summary>
        /// A DateTime.MinValue issue date from the settings means no upper wind data.
        /// UpperWindDataIssueDate uses this flag to choose between a formatted date and an error
        /// text.
        /// </summary>
        public bool IsUpperWindDataIssueDateAvailable
        {
            get
            {
                var available = true;
                if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetLatestUpperWindIssueDate() == DateTime.MinValue)
                    available = false;
                return available;
            }
        }

        /// <summary>
        /// Formats the date as long date, short time and a trailing " Z". The date is read from the
        /// settings a second time after the availability check.
        /// </summary>
        public string UpperWindDataIssueDate
        {
            get
            {
                if (IsUpperWindDataIssueDateAvailable)
                {
                    var issueDate = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetLatestUpperWindIssueDate();
                    return issueDate.ToLongDateString() + " " + issueDate.ToShortTimeString() + " Z";
                }
                return "ERROR! NO UPPER WIND DATA FOUND!";
            }
        }

        /// <summary>
        /// Uses the same MinValue convention as the issue date, but the date comes from
        /// ControlPanelShared's latest grid wind date.
        /// </summary>
        public bool IsUpperWindDataExpireDateAvailable
        {
            get
            {
                var available = true;
                if (ControlPanelShared.GetLatestGridWindDate() == DateTime.MinValue)
                    available = false;
                return available;
            }
        }

        public string UpperWindDataExpireDate
        {
            get
            {
                if (IsUpperWindDataExpireDateAvailable)
                {
                    var expireDate = ControlPanelShared.GetLatestGridWindDate();
                    return expireDate.ToLongDateString() + " " + expireDate.ToShortTimeString() + " Z";
                }
                return "ERROR! NO UPPER WIND DATA FOUND!";
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="MainViewModel"/> class.
        /// </summary>
        /// <exception cref="System.Exception">NULL</exception>
        public MainViewModel()
        {
            // The first block only checks that the generic application settings exist and
            // registers module event handlers. Any failure is logged as critical and replaced by a
            // generic settings exception, so construction stops before any user or ribbon setup.
            try
            {
                firstTime = true;

                if (ASConfiguration.EApplication.GenericInstance == null ||
                    ASConfiguration.EApplication.GenericInstance.ApplicationSettings == null)
                {
                    throw new Exception("Unable to read settings. Please reinstal PPS system.");
                }

                // Must run before any module opens, because HandleApplicationEvent dispatches to
                // the subscriptions collected here.
                RegisterApplicationEventSubscriptions();
            }
            catch (Exception e)
            {
                var log = ASLogManager.Instance.GetLogger(typeof(MainViewModel));
                log.CriticalError(@"MainViewModel could not be initialized.", e);
                throw new Exception(@"Unable to read settings. Please reinstal PPS system.");
            }

            try
            {
                // Loads CBUsers first. InitConstantPageSource builds per-user child buttons from
                // CBUsers and would fail on a null collection.
                InitializeUsersAndAccounts();

                _currentdispatcher = Dispatcher.CurrentDispatcher;
                // The open-module map and the tab collection must exist before OpenStartView,
                // which adds the start module's tab and registers the module here.
                m_openModules = new Dictionary<Type, List<IModule>>();
                TabbedContentCollection = new ObservableCollection<UserControl>();

                CloseTabCommand = new RelayCommand<TabItem>(CloseTab);

                // Commands are created before InitConstantPageSource because the built-in ribbon
                // buttons capture these command properties when they are built. Buttons built
                // earlier would hold null commands.
                InitializeCommands();
                _m_ListOfCommands = new List<RelayCommand<ASInterfaces.UserInterfaces.IUser>>();

                // Builds the ribbon page group from the built-in pages and the module
                // specifications. It depends on CBUsers and on the commands created just above.
                InitConstantPageSource();

                // Changes reported by the recent draft flight manager singleton refresh the
                // RecentFlightsEmpty binding.
                MRecentDraftFlightManager.Instance.RecentDraftFlightsChanged += RecentDraftFlightsChanged;

                ((ASSubject)CInfoErrorController.Instance).Subscribe(this, CInfoErrorController.CriticalExceptionoccurred, false);

                // Reading the last shutdown state also clears it. After an unclean shutdown an
                // error report is started, and the temp file cleaner is created later by
                // HandleErrorReportIsDone instead of here.
                if (LastPPS8ShutdownStateOK())
                    InitializeTempFileCleaner();
            }
            catch (Exception e)
            {
                // Failures in user loading, command creation, ribbon building or the shutdown
                // check abort construction, wrapped with the original exception as inner.
                throw new Exception(@"Unable to initialise application.", e);
            }

            try
            {
                // IPC hosting is optional at startup. Failures here are logged and construction
                // continues, but edit-flight and open-draft requests from other processes then
                // have no handler.
                SelnoTix.FlightPlanningSystem.IPC.FlightPlanningSystemIPCHoster.Instance.Open();
                SelnoTix.FlightPlanningSystem.IPC.FlightPlanningSystemIPCHoster.Instance.EditFlightRequestRecieved += Instance_EditFlightRequestRecieved;
                SelnoTix.FlightPlanningSystem.IPC.FlightPlanningSystemIPCHoster.Instance.OpenDraftFlightRequestRecieved += Instance_OpenDraftFlightRequestRecieved;
            }
            catch (Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof(MainViewModel)).CriticalError("Error opening IPC host", exception);
            }

            try
            {
                // A failure to hook the external listener is logged and startup continues.
                ExternalEventListener.Instance.NewDmiData += OnExternalEvent_NewDmiData;
            }
            catch (Exception exception)
            {
                ASLogManager.Instance.GetLogger(typeof(MainViewModel)).CriticalError("Error running event listener", exception);
            }

            // Bind RaisePropertyChanged to execute all commands!
            PropertyChanged += (o, e) => 
            {
                // For some reason - this needs to be delayed (due to binding)
                // Raise the can execute changed on the logginUser Commands.
                DispatcherHelper.UIDispatcher.BeginInvoke(new System.Action(() =>
                {
                    // Every property change of this view model queues a refresh of the flight-log,
                    // aircraft and runway editor commands. The inner BeginInvoke queues this
                    // refresh again, so it runs after the work already waiting on the dispatcher
                    // when the outer callback runs.
                    DispatcherHelper.UIDispatcher.BeginInvoke(new System.Action(() =>
                    {
                        LaunchDOSFlightLogEditorCommand.RaiseCanExecuteChanged();
                        LaunchDOSFlightLogEditorChildCommand.RaiseCanExecuteChanged();
                        LaunchDOSAircraftEditorCommand.RaiseCanExecuteChanged();
                        LaunchDOSAircraftEditorChildCommand.RaiseCanExecuteChanged();
                        LaunchDOSRWY2RWYEditorCommand.RaiseCanExecuteChanged();
                        LaunchDOSRWY2RWYEditorChildCommand.RaiseCanExecuteChanged();
                    }));

                    // These refreshes run in the outer callback itself, so they happen before the
                    // editor command refresh queued just above.
                    if (_m_ListOfCommands.Count > 0)
                        foreach (var cit in _m_ListOfCommands)
                        {
                            cit.RaiseCanExecuteChanged();
                        }
                }));
            };

            try
            {
                // The module login view model must exist before OpenStartView, because a
                // user-dependent start module opens through its PerformLogIn.
                ModuleLogInViewModel = new SelnoTix.UIUtilities.LogIn.ModuleLogInViewModel();
                OpenStartView();
            }
            catch (Exception ex)
            {
                throw new Exception(@"Unable to open start view.", ex);
            }
            // CanClose starts true. OnClosing recomputes it, and DoExit exits only while it is
            // true.
            CanClose = true;
        }

        /// <summary>
        /// Skips creation when there is no current user. Exceptions are logged as warnings, so a
        /// cleaner failure does not stop startup, a user switch or error report completion.
        /// </summary>
        private void InitializeTempFileCleaner()
        {
            try
            {
                var user = CurrentUser;
                if (user != null)
                    m_TempFileCleaner = TempFileCleaner.CreateInstance(user);
            }
            catch (Exception e)
            {
                m_log.Warning("Exception while initializing file cleaner", e);
            }
        }

        /// <summary>
        /// Resolves the "FlightList" specification if it is registered and opens it for the current
        /// user.
        /// </summary>
        private void OpenStartView()
        {
            var startModProp = GetStartModule();
            OpenStartView(startModProp, CurrentUser);
        }

        #endregion
        #region Initialization stuffs

        /// <summary>
        /// Created on first access and then reused. Each SelectedCurrentUser assignment overwrites
        /// the AssociatedUser and AfterSuccessfullLogIn left by the previous request.
        /// </summary>
        public SelnoTix.UIUtilities.LogIn.LogInViewModel LogInViewModel
        {
            get
            {
                if (m_LogInViewModel == null)
                    m_LogInViewModel = new SelnoTix.UIUtilities.LogIn.LogInViewModel();
                return m_LogInViewModel;
            }
        }

        private SelnoTix.UIUtilities.LogIn.LogInViewModel m_LogInViewModel;

        public SelnoTix.UIUtilities.LogIn.ModuleLogInViewModel ModuleLogInViewModel { get; private set; }

        /// <summary>
        /// IPC callback that passes the file path to OpenDraftFlight, which shows its own error
        /// dialogs.
        /// </summary>
        private void Instance_OpenDraftFlightRequestRecieved(string filePath)
        {
            OpenDraftFlight(filePath);
        }

        /// <summary>
        /// For each module specification in the container, every ApplicationEventRegistration
        /// handler is appended under its identifier, and the specification's
        /// RequestApplicationAction is routed to moduleSPec_RequestApplicationAction. Several
        /// specifications may use the same identifier; their handlers then accumulate in one list.
        /// </summary>
        private void RegisterApplicationEventSubscriptions()
        {
            var assemblies = Infrastructure.ModuleContainer.Modules.ResolveAll<IModuleSpecification>();

            foreach (var specification in assemblies)
            {
                foreach (var eventRegistration in specification.ApplicationEventRegistrations)
                {
                    if (!m_EventSubscriptions.ContainsKey(eventRegistration.Identifier))
                        m_EventSubscriptions[eventRegistration.Identifier] = new List<Action<object, IApplicationEvent>>();
                    // Each registration's Handler must be an Action<object, IApplicationEvent>.
                    // Any other delegate type makes this cast throw, which aborts the
                    // constructor's first block.
                    m_EventSubscriptions[eventRegistration.Identifier].Add((Action<object, IApplicationEvent>)eventRegistration.Handler);
                }
                specification.RequestApplicationAction += moduleSPec_RequestApplicationAction;
            }
        }

        /// <summary>
        /// Returns null when no specification is registered under "FlightList"; OpenStartView then
        /// only runs the configuration checks.
        /// </summary>
        private IModuleSpecification GetStartModule()
        {
            IModuleSpecification flightAgendaSpec = null;
            if (Infrastructure.ModuleContainer.Modules.IsRegistered<IModuleSpecification>("FlightList"))
                flightAgendaSpec = Infrastructure.ModuleContainer.Modules.Resolve<IModuleSpecification>("FlightList");
            return flightAgendaSpec;
        }

        /// <summary>
        /// Without a start module, the user's shared data directory check and integrity check run.
        /// A failed directory check, or a failed repair, shows an error and returns. With a start
        /// module, its program version is set and it opens with the user only if it is
        /// user-dependent.
        /// </summary>
        private void OpenStartView(IModuleSpecification startModuleSpecification, ASInterfaces.UserInterfaces.IUser user)
        {
            if (startModuleSpecification == null)
            {
                if (user != null)
                {
                    // The user may be null here; all checks are skipped in that case and nothing
                    // opens.
                    var sdResult = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.PerformSharedDataDirCheck(user);
                    if (!sdResult.SharedDataDirCheckSucceeded)
                    {
                        Xceed.Wpf.Toolkit.MessageBox.Show(string.Format("PPS8 configuration is incomplete.\nError occurred during check of account '{1}'.\n\r{0}", sdResult.ErrorMessage, user.CurrentAccount.Name), "Error loading module", MessageBoxButton.OK, MessageBoxImage.Hand);
                        return;
                    }

                    var icResult = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ExecuteIntegrityCheck(user);
                    if (!string.IsNullOrEmpty(icResult))
                    {
                        // A non-empty integrity result lists the settings with problems. Answering
                        // Yes runs the repair, whose returned text is checked again; answering No
                        // continues without further messages.
                        if (Xceed.Wpf.Toolkit.MessageBox.Show(string.Format("PPS8 configuration is incomplete.\nError occurred during integritycheck of account '{1}'.\n\rPress YES to automatic repair data for following settings:\n\r{0}", icResult, user.CurrentAccount.Name), "Error loading module", MessageBoxButton.YesNo, MessageBoxImage.Hand) == MessageBoxResult.Yes)
                        {
                            icResult = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ExecuteIntegrityRepairing(user);
                            if (!string.IsNullOrEmpty(icResult))
                            {
                                Xceed.Wpf.Toolkit.MessageBox.Show(string.Format("PPS8 configuration is incomplete.\nError occurred during integritycheck of account '{1}'.\n\r{0}", icResult, user.CurrentAccount.Name), "Error loading module", MessageBoxButton.OK, MessageBoxImage.Hand);
                                return;
                            }
                        }
                    }
                }
            }
            else
            {
                startModuleSpecification.PPS8ProgramVersion = ApplicationVersionString;
                if (!(startModuleSpecification is IUserDependentModuleSpecification))
                    OpenFromModuleSpecification(startModuleSpecification);
                else
                    OpenFromModuleSpecification(startModuleSpecification, user);
            }
        }

        /// <summary>
        /// Only OpenModuleApplicationAction requests are handled; other ApplicationActionEventArgs
        /// types are ignored.
        /// </summary>
        private void moduleSPec_RequestApplicationAction(object sender, ApplicationActionEventArgs args)
        {
            if (args is OpenModuleApplicationAction)
            {
                OpenModule(((OpenModuleApplicationAction)args).Module);
            }
        }

        /// <summary>
        /// Command target of per-user child ribbon buttons; it unpacks the pair created by
        /// CreateAndAddModuleOpenSpec.
        /// </summary>
        private void OpenFromModuleSpecification(ModuleOpenSpecificationObject obj)
        {
            OpenFromModuleSpecification(obj.ModuleSpecificatin, obj.User);
        }

        private void OpenFromModuleSpecification(IModuleSpecification obj)
        {
            OpenFromModuleSpecification(obj, (ASInterfaces.UserInterfaces.IUser)null);
        }

        /// <summary>
        /// Creates the module from its specification after environment checks. A module that is not
        /// user-dependent opens at once; a user-dependent one opens only after the module login
        /// succeeds. A specification that implements neither interface leaves module null, so
        /// nothing happens.
        /// </summary>
        public void OpenFromModuleSpecification(IModuleSpecification moduleSpec, ASInterfaces.UserInterfaces.IUser user = null)
        {
            IModule module = null;
            // Create module
            if (moduleSpec is IUserDependentModuleSpecification)
            {
                // A null user for a user-dependent specification falls back to the default user
                // instance when one exists.
                if (user == null)
                {
                    if(ASConfiguration.EApplication.DefaultUserInstance != null)
                        user = ASConfiguration.EApplication.DefaultUserInstance.User;
                }

                TryCreateModule(moduleSpec as IUserDependentModuleSpecification, user, out module);
            }
            else if (moduleSpec is INonUserDependentModuleSpecification)
            {
                TryCreateModule(moduleSpec as INonUserDependentModuleSpecification, out module);
            }

            // module stays null when any environment check failed, so nothing is shown. Success is
            // judged here by the module, not by TryCreateModule's return value.
            if (module != null)
            {
                var userModule = module as IUserDependentModule;
                if (userModule == null)
                {
                    OpenModule(module);
                    return;
                }

                ModuleLogInViewModel.Module = userModule;
                ModuleLogInViewModel.AfterSuccessfullLogIn = () =>
                {
                    OpenModule(module);
                };

                // Cancelling the login before any user-dependent module has been opened shuts the
                // application down. After one has been opened, cancelling only dismisses the
                // login.
                if (!HaveAnyUserDependentModulesBeenLoaded())
                {
                    ModuleLogInViewModel.AfterCancel = () =>
                    {
                        Application.Current.Shutdown();
                    };
                }
                else
                {
                    ModuleLogInViewModel.AfterCancel = null;
                }

                // The login runs for the module's AssociatedUser, which may differ from the user
                // passed in if the module changed it.
                ModuleLogInViewModel.PerformLogIn(userModule.AssociatedUser, true);
                // Marks the initial login as done, which changes the second argument
                // SelectedCurrentUser passes to PerformLogIn.
                firstTime = false;
            }
        }

        /// <summary>
        /// Caches a positive result: once true the flag is not recomputed. OpenModule also sets it
        /// when registering a user-dependent module, so closing all tabs does not reset it.
        /// </summary>
        private bool HaveAnyUserDependentModulesBeenLoaded()
        {
            if (m_HaveAnyUserDependentModulesBeenLoaded)
                return true;
            if (m_openModules == null || !m_openModules.Any())
                return false;

            m_HaveAnyUserDependentModulesBeenLoaded =
                m_openModules.Values.SelectMany(moduleList => moduleList).OfType<IUserDependentModule>().Any();

            return m_HaveAnyUserDependentModulesBeenLoaded;
        }

        private bool m_HaveAnyUserDependentModulesBeenLoaded;

        /// <summary>
        /// Makes the module's associated user current, matching users by the UserName.UserName
        /// text. A user not yet in CBUsers causes the installed users to be reloaded and the ribbon
        /// rebuilt, so per-user buttons include that user. The field is assigned directly;
        /// SetCurrentUser raises the CBUsers change if its checks pass.
        /// </summary>
        private void SetCurrentUserFromModule(IModule module)
        {
            var userModule = module as IUserDependentModule;
            if (userModule != null)
            {
                var user = CBUsers.FirstOrDefault(u => u.UserName.UserName == userModule.AssociatedUser.UserName.UserName);
                if (user == null)
                {
                    ObservableCollection<ASInterfaces.UserInterfaces.IUser> allusers = new ObservableCollection<ASInterfaces.UserInterfaces.IUser>(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().OrderBy(u => u.UserName.UserName));
                    ObservableCollection<ASInterfaces.UserInterfaces.IUser> customers = new ObservableCollection<ASInterfaces.UserInterfaces.IUser>();
                    if (allusers.Count > 0)
                    {
                        foreach (var customer in allusers)
                        {
                            customers.Add(customer);
                        }
                    }
                    m_CBUsers = customers;
                    InitConstantPageSource();
                    user = CBUsers.FirstOrDefault(u => u.UserName.UserName == userModule.AssociatedUser.UserName.UserName);
                }

                // If the reloaded list still has no match, the current user stays unchanged.
                if (user != null)
                    SetCurrentUser(user);
            }
        }

        /// <summary>
        /// The checks stop at the first failure: user validity, then the account's Users shared
        /// directory, then its CompanyData shared directory. Validity runs first, so the directory
        /// checks, which dereference user.CurrentAccount, never receive a null user.
        /// </summary>
        bool CheckApplicationEnvironment(ASInterfaces.UserInterfaces.IUser user)
        {
            if (!CheckUserValidity(user))
                return false;

            if (!CheckCompanySharedDirectoryExistance(user, PPSDataType.Users))
                return false;

            if (!CheckCompanySharedDirectoryExistance(user, PPSDataType.CompanyData))
                return false;

            return true;
        }

        /// <summary>
        /// Runs three stages; each failing stage logs a critical error and, when sendCriticalError
        /// is true, notifies the error controller. The stages are a null user, IsValid false, and
        /// the settings' credential check. An exception in any stage is logged as a warning and
        /// returns false without notifying.
        /// </summary>
        bool CheckUserValidity(ASInterfaces.UserInterfaces.IUser user, bool sendCriticalError = true)
        {
            var succeeded = true;

            try
            {
                if (user == null)
                {
                    var exeption = new ASSettingsException(SelnoTix.Utility.ASErrorHandling.SeverityLevel.Fatal, @"The user is missing. Please repair the application installation.", null);
                    ASLogManager.Instance.GetLogger(typeof(MainViewModel)).CriticalError(@"CheckUserValidity resulted in a critical error", exeption);

                    if (sendCriticalError)
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.CriticalException, exeption.Message);

                    return false;
                }

                if (!user.IsValid)
                {
                    var exception = new ASSettingsException(SelnoTix.Utility.ASErrorHandling.SeverityLevel.Fatal, string.Format(@"The user: {0} is invalid. Please use the PPS8SettingsManager to edit the user.", user.UserName), null);
                    ASLogManager.Instance.GetLogger(typeof(MainViewModel)).CriticalError(@"CheckUserValidity resulted in a critical error", exception);

                    if (sendCriticalError)
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.CriticalException, exception.Message);

                    return false;
                }

                // The credential check uses the user's stored password.
                var userCheck = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CheckUserValidity(user, user.Password);
                if (!userCheck.UserCheckSucceeded)
                {
                    var exception = new ASSettingsException(SelnoTix.Utility.ASErrorHandling.SeverityLevel.Fatal, string.Format(@"The user: {0} is invalid. Please use the PPS8SettingsManager to edit the user. ({1})", user.UserName, userCheck.ErrorMessage), null);
                    ASLogManager.Instance.GetLogger(typeof(MainViewModel)).CriticalError(@"CheckUserValidity resulted in a critical error", exception);

                    if (sendCriticalError)
                        CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.CriticalException, exception.Message);

                    succeeded = false;
                }

                return succeeded;
            }
            catch (Exception ex)
            {
                m_log.Warning("Error while checking user validity", ex);
                succeeded = false;
            }

            return succeeded;
        }

        /// <summary>
        /// Requires a non-null user. A missing directory for the requested data type is logged,
        /// sent to the error controller as critical, and reported as false instead of throwing.
        /// </summary>
        bool CheckCompanySharedDirectoryExistance(ASInterfaces.UserInterfaces.IUser user, PPSDataType directoryType)
        {
            var ok = true;

            var account = user.CurrentAccount;
            var companyUsersDirectory = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(directoryType, account);
            if (!companyUsersDirectory.Exists)
            {
                var exception = new ASSettingsException(SelnoTix.Utility.ASErrorHandling.SeverityLevel.Fatal, @"The Company Shared Data path: '" + companyUsersDirectory.Path + "' for Account: " + account.ICAO_ID + " - " + account.Name + " doesn't exist", null);
                ASLogManager.Instance.GetLogger(typeof(MainViewModel)).CriticalError(@"Critical error occurred during startup", exception);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.CriticalException, exception.Message);
                ok = false;
            }

            return ok;
        }

        /// <summary>
        /// Builds a flight specification for the settings' current user from the IPC list item.
        /// Departure and destination are looked up by ICAO code, and the flight number and date of
        /// flight are copied. The aircraft is looked up by identifier, then by tail number; if
        /// neither is found an InvalidOperationException is thrown, which the first catch turns
        /// into a warning dialog.
        /// </summary>
        private void Instance_EditFlightRequestRecieved(SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference.FPLListItem item, string newRoute, string acft)
        {
            try
            {
                var user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetCurrentUser();

                var spec = new EFlightSpecification(user, Guid.NewGuid());

                var aircraftLookup = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
                var airportManager = SelnoTix.Domain.Airport.AirportManager.GetInstance(spec.DepartureTime, user);

                spec.DepartureAirport = airportManager.GetAirportByICAO(item.ATCDep);
                spec.DestinationAirport = airportManager.GetAirportByICAO(item.ATCDest);
                spec.FLTNumber = item.FLTNumber;
                spec.DepartureTime = item.ATCDOF;

                var ac = aircraftLookup.GetAircraft(acft);
                if (ac == null)
                {
                    ac = aircraftLookup.GetAircraftByTailNumber(acft);
                    if (ac == null)
                        throw new InvalidOperationException("Aircraft not found");
                }

                // An empty route string leaves the specification's route unset. Otherwise it is
                // parsed under the specification's flight rules.
                if (!string.IsNullOrEmpty(newRoute))
                {
                    spec.FlightRoute = spec.DestinationFlightRouteController.CreateFlightRoute(spec.FlightRules, newRoute);
                }

                spec.AircraftState = ac.CreateStateObject();

                // EditFlight opens the specification as a new tab; any exception from it is
                // reported by the generic catch below.
                EditFlight(spec);
            }
            catch (InvalidOperationException ex)
            {
                var msg = string.Format("Unable to open AMEXSY flight for editing. The aircraft {0} was not found", item.ATCId);
                ASLogManager.Instance.GetLogger(typeof(MainViewModel)).Warning(msg, ex);
                MessageBox.Show(msg);
            }
            catch (Exception ex)
            {
                m_log.Warning(@"An error occurred while trying to open AMEXSY flight for editing", ex);
                MessageBox.Show("Unable to edit amexsy flight");
            }
        }

        /// <summary>
        /// Resolves the module through the service locator and overrides the constructor parameter
        /// named "constructorArgument" with spec. Unity matches overrides by parameter name, so
        /// renaming that constructor parameter would stop the override from applying. The wait
        /// cursor covers both resolution and opening.
        /// </summary>
        public void EditFlight(EFlightSpecification spec)
        {
            using (new WindowWaitCursor())
            {
                var r = (FlightPlanningModule)Infrastructure.ServiceLocator.Services.Resolve(typeof(FlightPlanningModule), new ParameterOverride("constructorArgument", spec));
                OpenModule(r);
            }
        }

        #endregion
        #region USERNAME stuffs

        /// <summary>
        /// Runs in the constructor before CBUsers exists, so CurrentUser here returns the settings'
        /// user itself. CurrentAccount is taken only if that user passes
        /// CheckApplicationEnvironment, which also reports any failure to the error controller.
        /// </summary>
        private void InitializeUsersAndAccounts()
        {
            // Keeps the CurrentUser and CurrentAccount bindings in step when the settings' current
            // user changes, whoever changes it.
            ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUserChanged += (o, e) =>
            {
                RaisePropertyChanged(() => CurrentUser);
                RaisePropertyChanged(() => CurrentAccount);
            };

            // SetCurrentUser current account
            if (CurrentUser != null && CheckApplicationEnvironment(CurrentUser))
            {
                m_currentAccount = CurrentUser.CurrentAccount;
            }

            // Installed users are sorted by UserName.UserName. That order sets the order of
            // per-user ribbon buttons and of the USERLIST line in the generated ini file.
            ObservableCollection<ASInterfaces.UserInterfaces.IUser> allusers = new ObservableCollection<ASInterfaces.UserInterfaces.IUser>(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().OrderBy(u => u.UserName.UserName));
            ObservableCollection<ASInterfaces.UserInterfaces.IUser> cuserCollection = new ObservableCollection<ASInterfaces.UserInterfaces.IUser>();
            if (allusers.Count > 0)
            {
                foreach (var customer in allusers)
                {
                    cuserCollection.Add(customer);
                }
            }
            CBUsers = cuserCollection;
            // PPSNames lists the installed accounts in the order the settings return them.
            PPSNames = new ObservableCollection<ASInterfaces.UserInterfaces.IAccount>(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts());
        }

        /// <summary>
        /// Returns the CBUsers instance whose name matches the settings' current user, so a
        /// selector bound to CBUsers receives an item from its own list. Returns null when no
        /// listed user matches. Before CBUsers is loaded, it returns the settings' user directly.
        /// </summary>
        public ASInterfaces.UserInterfaces.IUser CurrentUser
        {
            get
            {
                if (CBUsers == null)
                    return ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser;
                return CBUsers.FirstOrDefault(u => u.UserName.UserName == ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser.UserName.UserName);
            }
        }

        /// <summary>
        /// Setting a user does not switch at once: it starts a login for that user, and only
        /// AfterSuccessfullLogIn calls SetCurrentUser. A null value is ignored. The getter keeps
        /// returning CurrentUser, so a cancelled login leaves the current user unchanged.
        /// </summary>
        public ASInterfaces.UserInterfaces.IUser SelectedCurrentUser
        {
            get { return CurrentUser; }
            set
            {
                if (value == null)
                    return;

                LogInViewModel.AssociatedUser = value;
                LogInViewModel.AfterSuccessfullLogIn = () =>
                {
                    // A user missing from CBUsers, such as one installed after startup, causes a
                    // reload and a ribbon rebuild before the switch.
                    if (CBUsers.FirstOrDefault(u => u.UserName.UserName == LogInViewModel.AssociatedUser.UserName.UserName) == null)
                    {
                        ObservableCollection<ASInterfaces.UserInterfaces.IUser> allusers = new ObservableCollection<ASInterfaces.UserInterfaces.IUser>(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().OrderBy(u => u.UserName.UserName));
                        ObservableCollection<ASInterfaces.UserInterfaces.IUser> customers = new ObservableCollection<ASInterfaces.UserInterfaces.IUser>();
                        if (allusers.Count > 0)
                        {
                            foreach (var customer in allusers)
                            {
                                customers.Add(customer);
                            }
                        }
                        m_CBUsers = customers;
                        InitConstantPageSource();
                    }
                    SetCurrentUser(LogInViewModel.AssociatedUser);
                };
                // firstTime is still true on the first call, so the first login passes false and
                // later logins pass true.
                LogInViewModel.PerformLogIn(LogInViewModel.AssociatedUser, !firstTime);
                firstTime = false;
            }
        }

        /// <summary>
        /// Both failure paths raise CurrentUser, so a bound selector falls back to the user that is
        /// still current. On success the settings' current user is replaced only if it differs by
        /// reference, the account follows the user, the temp file cleaner is re-created for that
        /// user, and dependent bindings refresh.
        /// </summary>
        private void SetCurrentUser(ASInterfaces.UserInterfaces.IUser user)
        {
            if (!CheckUserValidity(user))
            {
                RaisePropertyChanged(() => CurrentUser);
                return;
            }

            if (!CheckApplicationEnvironment(user))
            {
                RaisePropertyChanged(() => CurrentUser);
                return;
            }

            // Save Current User on Generic Application.
            if (user != CurrentUser)
                ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser = user;

            // CurrentUserChanged invoked AFTER the user property is SetCurrentUser now.
            CurrentAccount = user.CurrentAccount;

            // The cleaner is always re-created here, even when the user did not change.
            InitializeTempFileCleaner();

            RaisePropertyChanged(() => CurrentUser);
            RaisePropertyChanged(() => CurrentUserString);
            RaisePropertyChanged(() => CBUsers);
            RaisePropertyChanged(() => SelectedCurrentUser);
        }

        /// <summary>
        /// Example: user name "pilot1" with account path "D:\PPS" gives "pilot1 (D:\PPS)". Without
        /// an account, or with an empty path, only the name is shown; with no current user the
        /// result is "".
        /// </summary>
        public string CurrentUserString
        {
            get
            {
                var returnUser = "";
                if (CurrentUser != null)
                {
                    returnUser = CurrentUser.UserName.UserName;
                    if (m_currentAccount != null && !String.IsNullOrEmpty(m_currentAccount.Path.Path))
                    {
                        returnUser = string.Format("{0} ({1})", returnUser, m_currentAccount.Path.Path);
                    }
                }
                return returnUser;
            }
        }

        /// <summary>
        /// Assigning through this setter raises the change. Code that sets m_CBUsers directly
        /// depends on a later RaisePropertyChanged(() =&gt; CBUsers).
        /// </summary>
        public ObservableCollection<ASInterfaces.UserInterfaces.IUser> CBUsers
        {
            get { return m_CBUsers; }
            set
            {
                m_CBUsers = value;
                RaisePropertyChanged(() => CBUsers);
            }
        }
        public ObservableCollection<ASInterfaces.UserInterfaces.IAccount> PPSNames
        {
            get { return m_PPSNames; }
            set
            {
                m_PPSNames = value;
                RaisePropertyChanged(() => PPSNames);
            }
        }

        public ASInterfaces.UserInterfaces.IAccount CurrentAccount
        {
            get { return m_currentAccount; }
            set
            {
                m_currentAccount = value;
                RaisePropertyChanged(() => CurrentAccount);
            }
        }

        #endregion

        // Draft Flights
        private void RecentDraftFlightsChanged(object sender, EventArgs e)
        {
            RaisePropertyChanged(() => RecentFlightsEmpty);
        }

        /// <summary>
        /// Fetched from the recent draft flight manager on every access instead of being cached.
        /// </summary>
        public ObservableCollection<ERecentDraftFlightItem> RecentDraftFlightItems
        {
            get
            {
                return MRecentDraftFlightManager.Instance.GetRecentDraftFlights();
            }
        }
        /// <summary>
        /// Gets a value indicating whether [recent flights empty].
        /// </summary>
        /// <value><c>true</c> if [recent flights empty]; otherwise, <c>false</c>.</value>
        public bool RecentFlightsEmpty
        {
            get
            {
                return RecentDraftFlightItems.Count > 0;
            }
        }

        /// <summary>
        /// Opens the draft flight.
        /// </summary>
        public void OpenDraftFlight(string filePath)
        {
            // The wait cursor is forced here and cleared in finally on every path.
            // MLoadFlightplanCommand returns the specification and, through the out parameter, the
            // draft metadata. The result is cast with as, so a result of any other type fails on
            // the next line and the generic catch reports it.
            System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                EDraftFlightMetaData dftMetaData;
                var dfspec = new MLoadFlightplanCommand(CurrentUser, filePath).Execute(out dftMetaData) as SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification;
                dfspec.ApplicationVersion = ApplicationVersionString;
                // The specification is marked as a draft flight and stamped with the running
                // application version before the module is built from it.
                dfspec.FlightPlanningUseCase = EFlightPlanningUseCase.DraftFlight;

                // The module is constructed directly rather than through the service locator. Its
                // content's DataContext must be a FlightViewModel to receive the draft metadata
                // before the tab opens.
                var flightPlanningModule = new FlightPlanningModule(new FlightPlanningModuleSpecification(), dfspec);
                (flightPlanningModule.Content.DataContext as SelnoTix.FlightPlanning.ViewModel.FlightViewModel).SetDraftFlightMetaData(dftMetaData);

                // OpenModule brings an already open equal module to the front instead of adding a
                // second tab.
                OpenModule(flightPlanningModule);
            }
            catch (ASAircraftDataLoadException aircraftDataLoadException)
            {
                // Aircraft data load failures show the exception's own message; any other failure
                // shows a generic resource text.
                m_log.CriticalError("Failed to open Draft Flight - ASAircraftDataLoadException", aircraftDataLoadException);
                MessageBox.Show(aircraftDataLoadException.Message, StringResources.Strings.WARN_UNABLE_TO_OPEN_DRAFTFLIGHT_TITLE, MessageBoxButton.OK, MessageBoxImage.Hand);
            }
            catch (Exception exception)
            {
                m_log.CriticalError("Failed to open Draft Flight - Please check the stacktrace.", exception);
                MessageBox.Show(StringResources.Strings.WARN_UNABLE_TO_OPEN_DRAFTFLIGHT, StringResources.Strings.WARN_UNABLE_TO_OPEN_DRAFTFLIGHT_TITLE, MessageBoxButton.OK, MessageBoxImage.Hand);
            }
            finally
            {
                System.Windows.Input.Mouse.OverrideCursor = null;
            }
        }

        /// <summary>
        /// One line per installed NAV data set, ordered by ValidTo and joined with CRLF. Each line
        /// reads "NAV cycle NAME valid from A to B", with the name upper-cased and short dates.
        /// </summary>
        public string NAVString
        {
            get
            {
                var retval = "NAV cycle {0} valid from {1} to {2}";
                string finalString = "";
                var sets = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
                foreach (var current in sets.GetAllNAVDataSets().OrderBy(n => n.ValidTo))
                {
                    if (finalString.Length != 0)
                        finalString += "\r\n";
                    finalString += string.Format(retval, current.Name.ToUpperInvariant(), current.ValidFrom.ToShortDateString(), current.ValidTo.ToShortDateString());
                }
                return finalString;
            }
        }

        public ObservableCollection<NAVCycleViewItem> NavCycles
        {
            get
            {
                // Sets are ordered by ValidTo, then CreateDate, so sets of the same cycle appear
                // oldest build first.
                if (m_NavCycles == null)
                {
                    var ncs = new List<NAVCycleViewItem>();
                    var sets = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
                    foreach (var current in sets.GetAllNAVDataSets().OrderBy(n => n.ValidTo).ThenBy(n => n.CreateDate))
                    {
                        ncs.Add(new NAVCycleViewItem(current));
                    }
                    m_NavCycles = new ObservableCollection<NAVCycleViewItem>(ncs);
                }

                return m_NavCycles;
            }
        }

        /// <summary>
        /// Rebuilt on every read. It excludes entries whose Name equals the current set's name, and
        /// it is empty when there is no current set or no cycle.
        /// </summary>
        public ObservableCollection<NAVCycleViewItem> OtherNavCycles
        {
            get
            {
                var currentDataset = GetCurrentNAV2DataSet();
                if (currentDataset == null || NavCycles == null ||!NavCycles.Any())
                    return new ObservableCollection<NAVCycleViewItem>();
                return new ObservableCollection<NAVCycleViewItem>(NavCycles.Where(c => c.Name != currentDataset.Name));
            }
        }

        /// <summary>
        /// Available when at least one installed set has not expired at the current UTC time, and
        /// none of those unexpired sets has recorded a connection (LastConnectTime above MinValue)
        /// while CanConnect is false. Example: two unexpired sets, one never connected and one that
        /// connected before but cannot now, gives false.
        /// </summary>
        public bool IsNavAvailable
        {
            get
            {
                var cs = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetAllNAVDataSets().Where(n => n.ValidTo >= System.DateTime.UtcNow).ToList();
                return cs.Any() && !cs.Any(n => n.LastConnectTime > DateTime.MinValue && !n.CanConnect);
            }
        }

        #region text time moniter

        public string WindString
        {
            get
            {
                return ControlPanelShared.GetGridWindsStatusText();
            }
        }

        /// <summary>
        /// Winds count as available while ControlPanelShared's latest grid wind date is at or after
        /// the current UTC time.
        /// </summary>
        public bool IsWindsAvailable
        {
            get
            {
                return ControlPanelShared.GetLatestGridWindDate() >= System.DateTime.UtcNow;
            }
        }

        public string CBTestString
        {
            get
            {
                return "Using CrewBriefing test database";
            }
        }

        /// <summary>
        /// Reads FlightRegistrationServiceEndpointAddress from the app settings; a missing key
        /// counts as an empty string. The endpoint counts as test when its upper-cased text
        /// contains "TESTSERVICES".
        /// </summary>
        public bool IsCBTestAvailable
        {
            get
            {
                bool inTest = false;
                string endpoint = ConfigurationManager.AppSettings["FlightRegistrationServiceEndpointAddress"];
                endpoint = endpoint != null ? endpoint : "";
                if (endpoint.ToUpper().Contains("TESTSERVICES"))
                {
                    inTest = true;
                }
                return inTest;
            }
        }

        #endregion

        #region Tab

        public ObservableCollection<UserControl> TabbedContentCollection
        {
            get { return _tabbedContentCollection; }
            set
            {
                _tabbedContentCollection = value;
                RaisePropertyChanged(() => TabbedContentCollection);
            }
        }

        /// <summary>
        /// Moves the CanSave, CanSaveAs, CanExportAs and CanShare subscriptions from the old tab's
        /// view model to the new one, so only the selected tab drives those four commands. It runs
        /// before the backing field changes, while the old control is still known.
        /// </summary>
        private void OnTabContentChanged(UserControl oldControl, UserControl newControl)
        {
            // CurrentUser is raised on every tab change, so user bindings refresh after the active
            // module may have switched users.
            RaisePropertyChanged(() => CurrentUser);
            if (oldControl != null && oldControl.DataContext is ASMainViewModelBase)
            {
                var viewModel = oldControl.DataContext as ASMainViewModelBase;

                viewModel.CanSaveChanged -= newViewModel_CanSaveChanged;
                viewModel.CanSaveAsChanged -= newViewModel_CanSaveAsChanged;
                viewModel.CanExportAsChanged -= newViewModel_CanExportAsChanged;
                viewModel.CanShareChanged -= newViewModel_CanShareChanged;
            }

            if (newControl != null && newControl.DataContext is ASMainViewModelBase)
            {
                var viewModel = newControl.DataContext as ASMainViewModelBase;

                viewModel.CanSaveChanged += newViewModel_CanSaveChanged;
                viewModel.CanSaveAsChanged += newViewModel_CanSaveAsChanged;
                viewModel.CanExportAsChanged += newViewModel_CanExportAsChanged;
                viewModel.CanShareChanged += newViewModel_CanShareChanged;
            }

        }

        void newViewModel_CanSaveChanged(object sender, EventArgs e)
        {

            SaveCommand.RaiseCanExecuteChanged();
        }

        void newViewModel_CanSaveAsChanged(object sender, EventArgs e)
        {
            SaveAsCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// ExportAs enablement is refreshed through the UI dispatcher queue rather than inline,
        /// unlike the other three handlers.
        /// </summary>
        void newViewModel_CanExportAsChanged(object sender, EventArgs e)
        {

            DispatcherHelper.UIDispatcher.BeginInvoke(new System.Action(() =>
                {
                    ExportAsCommand.RaiseCanExecuteChanged();
                }));
        }

        void newViewModel_CanShareChanged(object sender, EventArgs e)
        {

            ShareCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Gets or sets the selected tab content.
        /// </summary>
        /// <value>The selected tab content.</value>
        public UserControl SelectedTabContent
        {
            get { return _selectedTabContent; }
            set
            {
                // Assigning the control that is already selected does nothing. On a change the
                // ribbon is cleared and then set from the module whose content is the new control.
                // A control with no registered module keeps an empty ribbon until something else
                // sets it.
                if (value != SelectedTabContent)
                {
                    OnTabContentChanged(_selectedTabContent, value);
                    _selectedTabContent = value;
                    // Also set ribbon content to correct template!
                    DynamicRibbonContent = null;

                    if (value != null)
                    {
                        foreach (var mconent in m_openModules.Values)
                        {
                            foreach (var m in mconent)
                            {
                                if (m.Content == value)
                                {
                                    OnSettingModuleActive(m);
                                }
                            }
                        }

                        // The four document commands are re-queried because their Can methods read
                        // the new SelectedTabContent.
                        SaveCommand.RaiseCanExecuteChanged();
                        SaveAsCommand.RaiseCanExecuteChanged();
                        ExportAsCommand.RaiseCanExecuteChanged();
                        ShareCommand.RaiseCanExecuteChanged();
                    }

                    RaisePropertyChanged(() => SelectedTabContent);
                }
            }
        }

        /// <summary>
        /// Besides switching the ribbon, this tells the keyboard listener which module has focus.
        /// </summary>
        protected void OnSettingModuleActive(IModule module)
        {
            DynamicRibbonContent = module.RibbonContent;
            Infrastructure.Utility.KeyboardEventListener.Instance.SetFocusedModule(module);
        }
        /// <summary>
        /// Gets or sets the close tab command.
        /// </summary>
        /// <value>The close tab command.</value>
        public RelayCommand<TabItem> CloseTabCommand { get; set; }

        /// <summary>
        /// Closes a tab in this order: the tab's view model must confirm (a refusal leaves
        /// everything unchanged), OnClose runs, a disposable control is disposed, TabClosingMessage
        /// is sent and the control is unregistered from the messenger, then its module is found and
        /// detached. tabIndex must be a valid index into TabbedContentCollection.
        /// </summary>
        private void CloseTab(int tabIndex)
        {
            var modelBase = TabbedContentCollection[tabIndex].DataContext as ASMainViewModelBase;
            if (modelBase != null)
            {
                if (!CanCloseViewModel(modelBase))
                    return;
            }

            var viewModel = TabbedContentCollection[tabIndex].DataContext as ASViewModelBase;
            if (viewModel != null)
                viewModel.OnClose();

            if (TabbedContentCollection[tabIndex] is IDisposable)
                ((IDisposable)TabbedContentCollection[tabIndex]).Dispose();

            var tab = TabbedContentCollection[tabIndex];

            Messenger.Default.Send(new Infrastructure.Messages.TabClosingMessage { TabElement = tab });
            Messenger.Default.Unregister(tab);

            List<IModule> moduleList = null;
            IModule module = null;

            // Searches all type lists for the module whose Content is this control, keeping the
            // list it was found in.
            foreach (var modList in m_openModules.Values)
            {
                foreach (var mod in modList)
                {
                    if (mod.Content == tab)
                    {
                        module = mod;
                        break;
                    }
                }

                if (module != null)
                {
                    moduleList = modList;
                    break;
                }
            }

            // OpenModule registers every tab it adds, so this exception means the tab was added
            // some other way. By this point the tab's view model has already been closed.
            if (moduleList == null)
                throw new Exception("Could not find module to close. Seems like someone forgot to add it to the openmodules collection!");

            // Keyboard listening, the module list entry and the application-event handler are
            // removed before the content is taken apart.
            Infrastructure.Utility.KeyboardEventListener.Instance.StopListening(module);

            moduleList.Remove(module);
            module.ApplicationEvent -= HandleApplicationEvent;

            if (module != null)
            {
                // A module whose shutdown state is not OK triggers an error report for its
                // associated user, or with a null user if the module is not user-dependent.
                if (module.ShutdownStateNotOk)
                {
                    ASInterfaces.UserInterfaces.IUser user = null;
                    if (module is IUserDependentModule)
                        user = (module as IUserDependentModule).AssociatedUser;

                    m_Log.CriticalError("UNEXPECTED closing of flight - Create and send an 'Error report' to SELNOTIX...");
                    HandleErrorReport(user, FlightPlanningSystem.ErrorReport.ErrorReportType.UnexpectedModuleClose);
                }

                if (module.Content != null)
                {
                    if (module.Content.DataContext != null)
                    {
                        try
                        {
                            module.Content.DataContext = null;
                        }
                        catch (ArgumentException)
                        {
                            // module.Content.DataContext = null can throw exception about readonly property.
                        }
                    }
                    // The content is detached from its view model and bindings before the module
                    // drops its Content reference.
                    BindingOperations.ClearAllBindings(module.Content);

                    module.Content = null;
                }

                module = null;
            }

            var content = TabbedContentCollection[tabIndex];
            BindingOperations.ClearAllBindings(content);
            TabbedContentCollection.RemoveAt(tabIndex);

            // Selection moves to the tab just before the closed one, or to the first tab if the
            // closed one was first. Example: closing selected index 2 of [A, B, C] selects B;
            // closing index 0 of [A, B] selects B, now at index 0.
            if (SelectedTabContent == content)
            {
                if (TabbedContentCollection.Count > 0 && tabIndex > 0)
                    SelectedTabContent = TabbedContentCollection[tabIndex - 1];
                else if (TabbedContentCollection.Count > 0)
                    SelectedTabContent = TabbedContentCollection[0];
            }

            // With no tabs left, the navigation bar is shown again.
            if (TabbedContentCollection.Count == 0)
                HideNavBar = false;
        }

        /// <summary>
        /// The item's content must be one of TabbedContentCollection's controls; otherwise IndexOf
        /// gives -1 and the indexer in CloseTab throws.
        /// </summary>
        void CloseTab(TabItem item)
        {
            var tabIndex = TabbedContentCollection.IndexOf((UserControl)item.Content);
            CloseTab(tabIndex);
        }

        public bool CanClose
        {
            get { return m_CanClose; }
            set
            {
                m_CanClose = value;
            }
        }

        /// <summary>
        /// CanClose becomes false only when some open module asks to warn before closing and the
        /// user answers No. DoExit reads the result.
        /// </summary>
        public override void OnClosing()
        {
            CanClose = true;
            if (m_openModules.Any(c => c.Value.Any(m => m is IShouldWarnUserBeforeClosing &&
                   ((IShouldWarnUserBeforeClosing)m).ShouldWarnUserBeforeClosing())))
            {
                CanClose = false;
                if (Xceed.Wpf.Toolkit.MessageBox.Show(StringResources.Strings.MainViewModel_OpenModulesCloseProgramQuestion,
                        StringResources.Strings.MainViewModel_OpenModulesCloseProgramHeader,
                        MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes)
                {
                    CanClose = true;
                }
            }
        }

        /// <summary>
        /// Determines whether this instance [can close view model] the specified view model.
        /// </summary>
        /// <param name="viewModel">The view model.</param>
        /// <returns><c>true</c> if this instance [can close view model] the specified view model; otherwise, <c>false</c>.</returns>
        bool CanCloseViewModel(ASMainViewModelBase viewModel)
        {
            // A view model that does not implement the warning interface, or has nothing to warn
            // about, closes without a prompt. Otherwise only the user's Yes allows closing.
            var i = viewModel as IShouldWarnUserBeforeClosingViewModel;
            if (i == null)
                return true;

            if (!i.ShouldWarnUserBeforeClosing())
                return true;

            return Xceed.Wpf.Toolkit.MessageBox.Show(StringResources.Strings.MainViewModel_UnsavedDataModuleCloseModuleQuestion,
                                                    StringResources.Strings.MainViewModel_UnsavedDataModuleCloseModuleHeader,
                                                    MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes;
        }

        #endregion

        /// <summary>
        /// Gets or sets the selected ribbon.
        /// </summary>
        /// <value>The selected ribbon.</value>
        public UserControl SelectedRibbon
        {
            get { return _selectedRibbon; }
            set
            {
                _selectedRibbon = value;
                RaisePropertyChanged(() => SelectedRibbon);
            }
        }

        public string BannerText
        {
            get { return m_BannerText; }
            set
            {
                m_BannerText = value;
                // BannerVisible is raised along with BannerText because visibility is derived from
                // the text.
                RaisePropertyChanged(() => BannerVisible);
                RaisePropertyChanged(() => BannerText);
            }
        }

        /// <summary>
        /// The setter ignores the assigned value: any assignment clears BannerText, which hides the
        /// banner.
        /// </summary>
        public bool BannerVisible
        {
            get
            {
                return !string.IsNullOrEmpty(m_BannerText);
            }
            set { BannerText = ""; }
        }

        public bool ShowAbout
        {
            get { return m_showAbout; }
            set
            {
                m_showAbout = value;
                RaisePropertyChanged(() => ShowAbout);
            }
        }

        public string OfflineModeString
        {
            get { return OfflineModeEnabled ? "Offline" : "Online"; }
        }

        /// <summary>
        /// Read from the settings on every access. DoToggleOfflineMode raises this property and
        /// OfflineModeString after flipping the value.
        /// </summary>
        public bool OfflineModeEnabled
        {
            get
            {
                return ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled;
            }
        }
        public string ApplicationTitleString
        {
            get { return Assembly.GetExecutingAssembly().GetName().Name; }
        }

        public string ApplicationDescriptionString
        {
            get
            {
                // Taken from the Comments field of the executing assembly file's version resource;
                // ApplicationCopyrightString reads LegalCopyright from the same resource.
                FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
                return versionInfo.Comments;
            }
        }

        public string ApplicationVersionString
        {
            get
            {
                // This version is stamped onto module specifications, draft flights and error
                // report upload requests.
                return SelnoTix.Utility.MelneVo.MelneVoLocator.Helper.Version;
            }
        }

        public string ApplicationCopyrightString
        {
            get
            {
                FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
                return versionInfo.LegalCopyright;
            }
        }

        public ASRibbonPageGroup ConstantPageSource
        {
            get { return _constantPageSource; }
            set
            {
                _constantPageSource = value;
                RaisePropertyChanged(() => ConstantPageSource);
            }
        }

        public ObservableCollection<ASRibbonContextPageGroup> DynamicRibbonContent
        {
            get { return _dynamicRibbonContent; }
            set
            {
                _dynamicRibbonContent = value;
                RaisePropertyChanged(() => DynamicRibbonContent);
            }
        }

        public string RibbonContextTitle
        {
            get { return _ribbonContextTitle; }
            set
            {
                _ribbonContextTitle = value;
                RaisePropertyChanged(() => RibbonContextTitle);
            }
        }

        #region Observer

        /// <summary>
        /// Acknowledges any notification, including the critical-exception subscription made in the
        /// constructor, by returning true.
        /// </summary>
        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            return true;
        }

        public void OnExceptionoccurred(ASException ex)
        {
        }

        internal object CreateNewFlightPlan()
        {
            return null;
        }

        #endregion

        #region magic nav

        /// <summary>
        /// Handles the NewDmiData event of the external event listener.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void OnExternalEvent_NewDmiData(object sender, EventArgs e)
        {
            // Wind text and availability are computed when read, so raising their change is enough
            // to refresh them.
            RaisePropertyChanged(() => WindString);
            RaisePropertyChanged(() => IsWindsAvailable);
        }

        public RelayCommand<ASInterfaces.UserInterfaces.IUser> CreateValmeToCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> CreateAmexsyCombinedCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchCrewBriefingCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> CreateUploadDocumentsCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchCrewBriefingExtraCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> CreateFlowInfoCommand { get; set; }

        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchDOSFlightLogEditorCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchDOSFlightLogEditorChildCommand { get; set; }

        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchAirborneGoogleEarthFlights { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchTodaysGoogleEarthFlights { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchDOSAircraftEditorCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchDOSAircraftEditorChildCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchDOSRWY2RWYEditorCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchDOSRWY2RWYEditorChildCommand { get; set; }
        public RelayCommand<ASInterfaces.UserInterfaces.IUser> LaunchAirportInfoCommand { get; set; }

        public RelayCommand<ASInterfaces.UserInterfaces.IUser> CreateAcuKwikCommand { get; set; }

        public RelayCommand ExitCommand { get; set; }
        public RelayCommand HelpCommand { get; set; }
        public RelayCommand AboutCommand { get; set; }
        public RelayCommand CloseAboutCommand { get; set; }
        public RelayCommand NavCommand { get; set; }
        public RelayCommand GridWindsCommand { get; set; }
        public RelayCommand LaunchEropsEtopsAltsCommand { get; set; }
        public RelayCommand LaunchHealthCheckToolCommand { get; set; }
        public RelayCommand CreateMissionManagerCommand { get; set; }
        public RelayCommand CreateUploadSpecialDataCommand { get; set; }
        public RelayCommand CreateDownloadSpecialDataCommand { get; set; }
        public RelayCommand CreateDatabasesViewCommand { get; set; }
        public RelayCommand LaunchPPS8ManualCommand { get; set; }
        public RelayCommand LaunchPpsTechFaqCommand { get; set; }
        public RelayCommand LaunchPpsFlightPlanningFaqCommand { get; set; }
        public RelayCommand LaunchPPS8QuickReferenceCommand { get; set; }
        public RelayCommand LaunchCrewBriefingManualCommand { get; set; }
        public RelayCommand LaunchPPS8OnlineVideoTutorialCommand { get; set; }
        public RelayCommand LaunchTeamViewerSupportCommand { get; set; }
        public RelayCommand LaunchHelpDownloadCommand { get; set; }
        public RelayCommand CreateContactsViewCommand { get; set; }
        public RelayCommand SendErrorReportCommand { get; set; }
        public RelayCommand SavePerformanceReportCommand { get; set; }
        public RelayCommand<string> OpenRecentFlightCommand { get; set; }
        public RelayCommand ToggleOfflineModeCommand { get; set; }

        public RelayCommand LaunchOpsControlCommand { get; set; }

        /// <summary>
        /// Each command pairs an action with a can-execute. Each Child variant shares its parent's
        /// action but has its own can-execute. CreateAmexsyCombinedCommand reuses the offline check
        /// of CreateValmeToCommand. This must run before InitConstantPageSource.
        /// </summary>
        private void InitializeCommands()
        {
            CreateValmeToCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(CreateValmeTo, DoCreateValmeToCanExecute);
            CreateAmexsyCombinedCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(CreateAMEXSYCombinedViewer, DoCreateValmeToCanExecute);
            LaunchCrewBriefingCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(LaunchCrewBriefing, DoLaunchCrewBriefingCanExecute);
            LaunchCrewBriefingExtraCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(LaunchCrewBriefingExtra, DoLaunchCrewBriefingExtraCanExecute);
            LaunchDOSFlightLogEditorCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(LaunchDOSFlightLogEditor, DoLaunchDOSFlightLogEditorCanExecute);
            LaunchDOSFlightLogEditorChildCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(LaunchDOSFlightLogEditor, DoLaunchDOSFlightLogEditorChildCanExecute);
            LaunchDOSAircraftEditorCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(LaunchDOSAircraftEditor, DoLaunchDOSAircraftEditorCanExecute);
            LaunchDOSAircraftEditorChildCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(LaunchDOSAircraftEditor, DoLaunchDOSAircraftEditorChildCanExecute);
            LaunchDOSRWY2RWYEditorChildCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(LaunchDOSRWY2RWYEditor, DoLaunchDOSRWY2RWYEditorChildCanExecute);
            LaunchDOSRWY2RWYEditorCommand = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(LaunchDOSRWY2RWYEditor, DoLaunchDOSRWY2RWYEditorCanExecute);
            ExitCommand = new RelayCommand(DoExit, DoExitCanExecute);
            HelpCommand = new RelayCommand(DoHelp);
            AboutCommand = new RelayCommand(DoAbout);
            LaunchHealthCheckToolCommand = new RelayCommand(LaunchHealthCheckTool);
            CloseAboutCommand = new RelayCommand(DoCloseAbout);
            NavCommand = new RelayCommand(DoNav, DoNavCanExecute);
            GridWindsCommand = new RelayCommand(DoGridWinds, DoGridWindsCanExecute);
            LaunchPPS8ManualCommand = new RelayCommand(LaunchPPS8Manual, DoLaunchPPS8ManualCanExecute);
            LaunchPpsTechFaqCommand = new RelayCommand(LaunchPpsTechFaq, DoLaunchPpsTechFaqCanExecute);
            LaunchPpsFlightPlanningFaqCommand = new RelayCommand(LaunchPpsFlightPlanningFaq, DoLaunchPpsFlightPlanningFaqCanExecute);
            LaunchPPS8QuickReferenceCommand = new RelayCommand(LaunchPPS8QuickReference, DoLaunchPPS8QuickReferenceCanExecute);
            LaunchCrewBriefingManualCommand = new RelayCommand(LaunchCrewBriefingManual, DoLaunchCrewBriefingManualCanExecute);
            LaunchPPS8OnlineVideoTutorialCommand = new RelayCommand(LaunchPPS8Tutorial1, DoLaunchPPS8Tutorial1CanExecute);
            LaunchTeamViewerSupportCommand = new RelayCommand(LaunchTeamViewerSupport, DoLaunchTeamViewerSupportCanExecute);
            LaunchHelpDownloadCommand = new RelayCommand(LaunchHelpDownload, DoLaunchHelpDownloadCanExecute);
            CreateContactsViewCommand = new RelayCommand(CreateContactsView, DoCreateContactsViewCanExecute);
            SendErrorReportCommand = new RelayCommand(CreateAndSendErrorReport);
            SavePerformanceReportCommand = new RelayCommand(SavePerformanceReport, SavePerformanceReportCanExecute);
            LaunchAirborneGoogleEarthFlights = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(CreateAirborneGoogleEarthFlights, DoCreateAirborneGoogleEarthFlightsCanExecute);
            LaunchTodaysGoogleEarthFlights = new RelayCommand<ASInterfaces.UserInterfaces.IUser>(CreateTodaysGoogleEarthFlights, DoCreateTodaysGoogleEarthFlightsCanExecute);
            // Recent flight entries pass their full file path as the command parameter.
            OpenRecentFlightCommand = new RelayCommand<string>((string fullPath) => { OpenDraftFlight(fullPath); });
            ToggleOfflineModeCommand = new RelayCommand(DoToggleOfflineMode);
            LaunchOpsControlCommand = new RelayCommand(LaunchOpsControl, DoLaunchOpsControlCanExecute);
        }

        /// <summary>
        /// Runs on a new thread so the download does not block the UI; the busy box is shown at the
        /// start and hidden in finally. Without a user parameter the settings' current user is
        /// used. The response is written to AirborneFlights.kml under the user temp directory's
        /// "Google Earth Files" folder, replacing any earlier file, and then opened with the
        /// application associated with that file type.
        /// </summary>
        private void CreateAirborneGoogleEarthFlights(ASInterfaces.UserInterfaces.IUser user = null)
        {
            var thread = new Thread(() =>
            {
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Downloading Google Earth Data. \nThis may take a while. Please wait.", Title = "Prepairing GE data" });
                try
                {
                    if (user == null)
                    {
                        var appSettings = ASConfiguration.EApplication.GenericInstance.ApplicationSettings;
                        user = appSettings.GetCurrentUser();
                    }

                    var fileName = "AirborneFlights.kml";
                    var filePath = new ASDirectory(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempDir(),
                    "Google Earth Files", true).Path + @"\" + fileName;

                    using (var writer = new StreamWriter(filePath))
                    {
                        using (var service = WebServiceFactoryFacade.GetGoogleEarthFlightService())
                        {
                            var response = service.GetCustomerAirborneFlights(user);
                            writer.WriteLine(response);
                        }
                    }


                    // Process.Start on a data file opens it through the shell association; a
                    // missing association lands in the catch and shows the error message.
                    Process.Start(filePath);
                }
                catch (Exception e)
                {
                    var error = "Error downloading data";
                    ASLogManager.Instance.GetLogger(typeof(MainViewModel)).Warning(error, e);
                    MessageBox.Show(error + Environment.NewLine + e.Message);
                }
                finally
                {
                    Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = false });
                }
            }) { Name = "MainViewModel.CreateAirborneGoogleEarthFlights" + Guid.NewGuid().ToString() };
            thread.Start();
        }

        /// <summary>
        /// Same flow as CreateAirborneGoogleEarthFlights, but it writes the response of
        /// GetCustomerTodayFlights to TodayFlights.kml.
        /// </summary>
        private void CreateTodaysGoogleEarthFlights(ASInterfaces.UserInterfaces.IUser user = null)
        {
            var thread = new Thread(() =>
            {
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Downloading Google Earth Data. \nThis may take a while. Please wait.", Title = "Prepairing GE data" });
                try
                {
                    if (user == null)
                    {
                        var appSettings = ASConfiguration.EApplication.GenericInstance.ApplicationSettings;
                        user = appSettings.GetCurrentUser();
                    }

                    var fileName = "TodayFlights.kml";
                    var filePath = new ASDirectory(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempDir(),
                    "Google Earth Files", true).Path + @"\" + fileName;

                    using (var writer = new StreamWriter(filePath))
                    {
                        using (var service = WebServiceFactoryFacade.GetGoogleEarthFlightService())
                        {
                            var response = service.GetCustomerTodayFlights(user);
                            writer.WriteLine(response);
                        }
                    }


                    Process.Start(filePath);
                }
                catch (Exception e)
                {
                    var error = "Error downloading data";
                    ASLogManager.Instance.GetLogger(typeof(MainViewModel)).Warning(error, e);
                    MessageBox.Show(error + Environment.NewLine + e.Message);
                }
                finally
                {
                    Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = false });
                }
            }) { Name = "MainViewModel.CreateTodaysGoogleEarthFlights" + Guid.NewGuid().ToString() };
            thread.Start();
        }

        /// <summary>
        /// Builds a DotNetZip selection expression. For example, name "*.txt" with a yyyy-MM-dd
        /// fromDate gives "name = *.txt AND mtime &gt;= " followed by that date, which matches
        /// files with that pattern modified on or after the date.
        /// </summary>
        private string CreateSelectionCriteria(string name, string fromDate)
        {
            return string.Format("name = {0} AND mtime >= {1}", name, fromDate);
        }

        /// <summary>
        /// Runs on the worker thread started by CreateAndSendErrorReport. It validates the folder
        /// info, zips the chosen communications folder under a folder named by a new GUID together
        /// with the log folder, and uploads the archive. Success or failure is reported in dialogs
        /// marshalled to the UI dispatcher.
        /// </summary>
        private void CreateAndUploadErrorFile(CommunicationsFolderInfo communicationsFolderInfo)
        {
            try
            {
                if (communicationsFolderInfo == null)
                {
                    m_Log.CriticalError(@"An error occurred during generation or upload of error report - communicationsFolderInfo is null");
                    return;
                }

                if (communicationsFolderInfo.User == null)
                {
                    m_Log.CriticalError(@"An error occurred during generation or upload of error report - user is null");
                    return;
                }

                // Create error dump zip file which is uploaded to server

                var guid = Guid.NewGuid().ToString();
                // The archive goes to <user temp>\<guid>\<guid>.zip, so each report gets its own
                // directory and file name.
                var errorZipFilePath = Path.Combine(new ASDirectory(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserTempDir(), guid, true).Path, guid + ".zip");

               
                // The GUID directory has already been created by this point, even when the folder
                // check below stops the report.
                if (communicationsFolderInfo.Folder == null || !communicationsFolderInfo.Folder.Exists)
                {
                    m_Log.CriticalError(
                        @"An error occurred during generation or upload of error report - guid communication folder is null or does not exist");
                    return;
                }

                FileInfo errorZipFile = null;
                using (ZipFile zip = new ZipFile())
                {
                    zip.CompressionLevel = CompressionLevel.Level6;
                    // The communications folder appears inside the archive under the GUID name,
                    // and the logs under "Log files".
                    zip.AddDirectory(communicationsFolderInfo.Folder.FullName, guid);

                    var logFolder = LogFileHelper.GetLogFilePath();
                    if (Directory.Exists(logFolder))
                        zip.AddDirectory(logFolder, "Log files");

                    zip.Save(errorZipFilePath);
                    // The FileInfo is taken right after Save, so the existence check below
                    // reflects the file actually written.
                    errorZipFile = new FileInfo(errorZipFilePath);
                }


                if (errorZipFile != null && errorZipFile.Exists)
                {
                    var r = new ErrorFileUploadRequest()
                    {
                        User = communicationsFolderInfo.User,
                        FileName = errorZipFile.FullName,
                        ProductName = ApplicationTitleString,
                        MachineName = Environment.MachineName,
                        ProductVersion = ApplicationVersionString,
                        ErrorSubject = "Error report from PPS8",
                        ErrorText = "Error report uploaded manual from a PPS8 client"
                    };

                    // The upload request carries the folder's resolved user, not necessarily the
                    // current user.
                    ErrorFileUploader.Instance().UploadErrorFile(r);
                    

                    // The busy box is hidden right after the upload, before the success dialog
                    // blocks this thread.
                    Messenger.Default.Send(new BusyBoxMessage { ShouldShow = false });

                    // Uses Invoke rather than BeginInvoke: the dialog is shown on the UI thread
                    // while this worker waits for it to be dismissed.
                    DispatcherHelper.UIDispatcher.Invoke(() =>
                    {
                        System.Windows.MessageBox.Show("Data for debug purposes has successfully been gathered and uploaded.", ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentAppName, MessageBoxButton.OK);
                    });
                }
                else
                {
                    m_Log.CriticalError(@"An error occurred during generation or upload of error report - errorZipFile is null");
                }

            }
            catch (Exception e)
            {
                string errorMessage = string.Format("Error during gathering and upload of error data. \n{0}", e.Message);
                m_Log.CriticalError("Error during gathering and upload of error data. {0}", e);
                DispatcherHelper.UIDispatcher.Invoke(() =>
                {
                    System.Windows.MessageBox.Show(errorMessage, ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentAppName, MessageBoxButton.OK, MessageBoxImage.Hand);
                });
            }
        }

        /// <summary>
        /// Needs a PPSTempData subfolder that contains qzOPENCopy.bat; if either is missing, this
        /// is logged and returns false. The batch file is started through the shell and given up to
        /// 10 seconds. Success is judged only by a QzOPENCopy folder existing afterwards.
        /// </summary>
        private bool CreateQZErrorDump(DirectoryInfo communicationsGuidFolder)
        {
            var ppsTempSubDir = communicationsGuidFolder.GetDirectories("PPSTempData").FirstOrDefault();
            if (ppsTempSubDir == null)
            {
                m_Log.DebugFormat(@"An error occurred during qz dump generation - ppsTempSubDir is null");
                return false;
            }

            string qzOpenCopySubFolderName = "QzOPENCopy";

            if (ppsTempSubDir.GetDirectories(qzOpenCopySubFolderName).Any())
            {
                // Delete QzOPENCopy directory structure if it already exists
                List<string> directoriesToDelete = new List<string>();

                // Directory paths are collected first and deleted afterwards. Removing leftovers
                // means the existence check after the batch run reflects only this run's output.
                foreach (var qzOpenCopySubdir in ppsTempSubDir.GetDirectories(qzOpenCopySubFolderName))
                {
                    directoriesToDelete.Add(qzOpenCopySubdir.FullName);
                }

                foreach (var dir in directoriesToDelete)
                {
                    Directory.Delete(dir, true);
                }
            }

            var qzCopyFile = ppsTempSubDir.GetFiles("qzOPENCopy.bat").FirstOrDefault();
            if (qzCopyFile == null)
            {
                m_Log.DebugFormat(@"An error occurred during qz dump generation - qzCopyFile is null");
                return false;
            }

            using (Process generateQZDumpProcess = new Process())
            {
                generateQZDumpProcess.StartInfo.FileName = qzCopyFile.FullName;
                // With UseShellExecute the batch file starts through the shell, so no console
                // output is captured here.
                generateQZDumpProcess.StartInfo.UseShellExecute = true;

                generateQZDumpProcess.Start();
                // WaitForExit returns after 10000 ms even if the batch is still running. The
                // process is not killed, so a slow run makes the existence check below report
                // failure.
                generateQZDumpProcess.WaitForExit(10000); // Wait up to 10 seconds
            }

            if (!ppsTempSubDir.GetDirectories(qzOpenCopySubFolderName).Any())
            {
                m_Log.DebugFormat(@"An error occurred during qz dump generation - QzOPENCopy directory not found in PPSTemp sub dir");
                return false;
            }

            return true;
        }

        

        /// <summary>
        /// Body of SendErrorReport's worker thread. It builds a zip on the desktop from recent
        /// communications files, program-file text files and both log folders, then uploads it. Any
        /// failure shows a generic error dialog, and finally hides the busy box.
        /// </summary>
        private void CreateErrorReportFile()
        {
            try
            {
                
                // Gather data for report
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Gathering and compressing data for debug purposes. \nThis may take a while. Please wait.", Title = "Preparing debug data" });

                // The archive is written to the current Windows user's desktop and stays there
                // after the upload.
                var desktop = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
                var pathString = desktop + "\\FlightPlanningDebug ";

                // The name pattern "FlightPlanningDebug dd-MM-yy'T'HH-mm.zip" has minute
                // resolution, so a second report in the same minute replaces the first file, which
                // is deleted before saving.
                string filename = pathString + DateTime.Now.ToString("dd-MM-yy'T'HH-mm") + ".zip";
                if (File.Exists(filename))
                    File.Delete(filename);

                var appSettings = ASConfiguration.EApplication.GenericInstance.ApplicationSettings;
                var currentUser = appSettings.GetCurrentUser();
                var userSettings = ASConfiguration.EApplication.UserInstance(currentUser).UserSettings;

                // Only gather data from the last day
                DateTime d = DateTime.Now;
                // fromDate keeps only the date part, so files modified since midnight at the start
                // of the previous day are selected, a window 24 to 48 hours long.
                d = d.AddDays(-1);
                string fromDate = d.ToString("yyyy-MM-dd");

                var communicationsFolder = appSettings.TempPPSCommunicationsFolder.Path;


                using (ZipFile zip = new ZipFile())
                {
                    zip.CompressionLevel = CompressionLevel.Level6;
                    // If the communications folder is missing, the archive still gets the
                    // program-file text files and any log folders that exist.
                    if (Directory.Exists(communicationsFolder))
                    {
                        var selectionTitle = string.Format("PPS Communication data (from {0}...)", fromDate);
                        // Four selections add .txt, .xml, .pps and .flt files from the
                        // communications folder, recursing into subfolders. All go under one
                        // archive folder whose name shows the start date.
                        zip.AddSelectedFiles(CreateSelectionCriteria("*.txt", fromDate), communicationsFolder, selectionTitle, true);
                        zip.AddSelectedFiles(CreateSelectionCriteria("*.xml", fromDate), communicationsFolder, selectionTitle, true);
                        zip.AddSelectedFiles(CreateSelectionCriteria("*.pps", fromDate), communicationsFolder, selectionTitle, true);
                        zip.AddSelectedFiles(CreateSelectionCriteria("*.flt", fromDate), communicationsFolder, selectionTitle, true);
                    }

                    // Only .txt files are taken from the program files path, recursing into
                    // subfolders.
                    zip.AddSelectedFiles("*.txt", ASConfiguration.EApplication.GenericInstance.ApplicationSettings.ProgramFilesPath.Path, "Program Files (txt only)", true);
                    var logFolder = LogFileHelper.GetLogFilePath();
                    if (Directory.Exists(logFolder))
                        zip.AddDirectory(logFolder, "Log files");

                    // The group download log folder is added under the same "Log files" archive
                    // folder as the main logs.
                    var logFolderGDH = LogFileHelper.GetGroupDownloadLogFilePath();
                    if (Directory.Exists(logFolderGDH))
                        zip.AddDirectory(logFolderGDH, "Log files");
                    
                    zip.Save(filename);
                }

                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Sending data to SelnoTix. \nThis may take a while. Please wait.", Title = "Transmitting debug data" });

                // Upload to SelnoTix
                var r = new ErrorFileUploadRequest()
                {
                    User = currentUser,
                    FileName = filename,
                    ProductName = ApplicationTitleString,
                    MachineName = Environment.MachineName,
                    ProductVersion = ApplicationVersionString,
                    ErrorSubject = "Error report file from PPS8",
                    ErrorText = "Error report file uploaded from a PPS8 client"
                };

                // The upload request names the settings' current user and the desktop archive
                // path.
                ErrorFileUploader.Instance().UploadErrorFile(r);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(MainViewModel)).CriticalError("Unable to create debug package", e);
                MessageBox.Show("An unknown error occurred while trying to create debug package. Please manually inspect the system log file", "Unspecified error", MessageBoxButton.OK, MessageBoxImage.Hand);
            }
            finally
            {
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = false });
            }
        }

        public void SendErrorReport()
        {
            // Runs CreateErrorReportFile on a new named thread, so the caller returns at once.
            var thread = new Thread(CreateErrorReportFile) { Name = "MainViewModel.SendErrorReport" + Guid.NewGuid().ToString() };
            thread.Start();
        }

        /// <summary>
        /// Finds the communications folder and creates the QZ dump on the calling thread; if either
        /// fails, an error is logged and the method returns. Only the zip and upload run on a new
        /// thread. The outer finally hides the busy box when this method returns; the worker then
        /// shows and hides it again itself.
        /// </summary>
        public void CreateAndSendErrorReport()
        {
            CommunicationsFolderInfo commFolderInfo = null;
            try
            {
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Gathering and compressing data for debug purposes. \nThis may take a while. Please wait.", Title = "Preparing debug data" });
                m_Log.DebugFormat("Preparing debug data - Finding Communications folder");
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Gathering and compressing data for debug purposes - Finding Communications folder. \nThis may take a while. Please wait.", Title = "Preparing debug data" });
                // A null result means no suitable folder with a resolvable user was found; the
                // reason has already been logged and shown in the busy box.
                commFolderInfo = GetCommunicationsFolderInfo();
                if (commFolderInfo == null)
                {
                    m_Log.CriticalError("Error preparing debug data - Communications folder not found");
                    return;
                }

                // Create QZ error dump 
                m_Log.DebugFormat("Preparing debug data - Creating error file (QZ dump)");
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Gathering and compressing data for debug purposes - Creating error file (QZ dump). \nThis may take a while. Please wait.", Title = "Preparing debug data" });
                // CreateQZErrorDump can block this thread for up to 10 seconds.
                if (!CreateQZErrorDump(commFolderInfo.Folder))
                {
                    m_Log.CriticalError("Error preparing debug data - Could not create QZError dump");
                    return;
                }

                // The worker catches and logs its own failures, because exceptions on this thread
                // would not reach the outer catch.
                var thread = new Thread(() =>
                {
                    try
                    {
                        Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Gathering and compressing data for debug purposes - Uploading error file. \nThis may take a while. Please wait.", Title = "Preparing debug data" });
                        CreateAndUploadErrorFile(commFolderInfo);
                    }
                    catch (Exception e)
                    {
                        m_Log.CriticalError(string.Format(@"An error occurred during generation or upload of error report. {0}", e.ToString()));
                    }
                    finally
                    {
                        Messenger.Default.Send(new BusyBoxMessage { ShouldShow = false });
                    }
                });
                thread.Name = "MainViewModel.CreateAndUploadErrorFile" + Guid.NewGuid().ToString();
                thread.Start();
            }
            catch (Exception e)
            {
                m_Log.CriticalError(string.Format(@"An error occurred during generation of error report. {0}", e.ToString()));
            }
            finally
            {
                Messenger.Default.Send(new BusyBoxMessage { ShouldShow = false });
            }
        }

        /// <summary>
        /// Chooses the folder to report from the ten most recently created subfolders of the temp
        /// communications folder, keeping only those that yield a user. Returns null when the
        /// folder is missing, has no subfolders, or no candidate yields a user. The busy box text
        /// is updated at each step.
        /// </summary>
        private CommunicationsFolderInfo GetCommunicationsFolderInfo()
        {
            DirectoryInfo commFolder = new DirectoryInfo(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.TempPPSCommunicationsFolder.Path);
            if (!commFolder.Exists)
            {
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Gathering and compressing data for debug purposes - Temp PPS Communications folder not found. \nThis may take a while. Please wait.", Title = "Preparing debug data" });
                m_log.CriticalError(@"Gathering and compressing data for debug purposes - Temp PPS Communications folder not found.");
                return null;
            }

            if (!commFolder.GetDirectories().Any())
            {
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Gathering and compressing data for debug purposes - Temp PPS Communications folder does not contain any sub-directories. \nThis may take a while. Please wait.", Title = "Preparing debug data" });
                m_log.CriticalError(@"Gathering and compressing data for debug purposes - Temp PPS Communications folder does not contain any sub-directories.");
                return null;
            }

            List<CommunicationsFolderInfo> latestCommFolderInfoList = new List<CommunicationsFolderInfo>();
            var latestCommFoldersOrdered = from c in commFolder.GetDirectories() orderby c.CreationTime descending select c;

            // Take 10 latest communication folders
            var firstCommFolders = latestCommFoldersOrdered.Take(10);
            // Example: with 15 subfolders only the 10 newest are examined; if the two newest have
            // no usable .flt file, SelectCommFolder picks the third newest.
            foreach (var commFol in firstCommFolders)
            {
                var commFolderInfo = new CommunicationsFolderInfo() { User = GetUserFromGuidCommunicationsFolder(commFol), Folder = commFol };
                if (commFolderInfo.User != null)
                    latestCommFolderInfoList.Add(commFolderInfo);
            }


            if (latestCommFolderInfoList.Any())
            {
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Gathering and compressing data for debug purposes - latest possible guid folders found in Temp PPS Communications folder. \nThis may take a while. Please wait.", Title = "Preparing debug data" });
            }

            var selectedCommunicationsFolderInfo = SelectCommFolder(latestCommFolderInfoList);
            if (selectedCommunicationsFolderInfo != null)
            {
                Messenger.Default.Send(new BusyBoxMessage() { ShouldShow = true, Message = "Gathering and compressing data for debug purposes - selected guid folder found in Temp PPS Communications folder. \nThis may take a while. Please wait.", Title = "Preparing debug data" });
            }

            return selectedCommunicationsFolderInfo;
        }

        /// <summary>
        /// Returns the candidate with the newest CreationTime, or null for a null or empty
        /// sequence.
        /// </summary>
        private CommunicationsFolderInfo SelectCommFolder(IEnumerable<CommunicationsFolderInfo> communicationsFolderInfoList)
        {
            if (communicationsFolderInfoList == null || !communicationsFolderInfoList.Any())
                return null;
            var selectedRequest = communicationsFolderInfoList.OrderByDescending(fi => fi.Folder.CreationTime).First();
            return selectedRequest;
        }

        /// <summary>
        /// Follows &lt;guid&gt;\Input Data\PPS Input backups and uses the first *.flt file found
        /// there. A missing level returns null.
        /// </summary>
        private ASInterfaces.UserInterfaces.IUser GetUserFromGuidCommunicationsFolder(DirectoryInfo guidDirectory)
        {
            if (guidDirectory == null)
                return null;

            // Find input data directory
            DirectoryInfo inputDataDirectory = guidDirectory.GetDirectories("Input Data").FirstOrDefault();
            if (inputDataDirectory == null)
                return null;

            // Find input backups directory
            DirectoryInfo inputBackupsDirectory = inputDataDirectory.GetDirectories("PPS Input backups").FirstOrDefault();
            if (inputBackupsDirectory == null)
                return null;

            // Find first Input backups FLT file
            var fltFile = inputBackupsDirectory.GetFiles("*.flt").FirstOrDefault();
            if (fltFile == null)
                return null;


            return GetUserFromFLTFile(fltFile);
        }

        /// <summary>
        /// Uses the rest of the first line that starts with "CBUSER;" (prefix compared ignoring
        /// case) as an account name; for example "CBUSER;XYZ" gives "XYZ". The settings' current
        /// user is returned when its account has that name; otherwise the first installed user with
        /// that account name, or null.
        /// </summary>
        private ASInterfaces.UserInterfaces.IUser GetUserFromFLTFile(FileInfo fltFile)
        {
            if (fltFile == null)
                return null;

            // The whole file is read into memory and scanned line by line; scanning stops at the
            // first match.
            var fltFileText = File.ReadAllText(fltFile.FullName);

            var accountName = string.Empty;
            using (StringReader reader = new StringReader(fltFileText))
            {
                var line = reader.ReadLine();
                while (line!=null)
                {
                    if (line.StartsWith("CBUSER;", true, CultureInfo.InvariantCulture))
                    {
                        accountName = line.Replace("CBUSER;","");
                        break;
                    }
                    line = reader.ReadLine();
                }               
            }

            if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser.CurrentAccount.Name == accountName)
                return ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser;

            // Fallback - find the installed user with this account name
            return ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().FirstOrDefault(u => u.CurrentAccount.Name == accountName);
        }

        #endregion magic nav

        /// <summary>
        /// Toggles the offline mode.
        /// </summary>
        private void DoToggleOfflineMode()
        {
            // Flips the stored offline flag and refreshes the text and flag bindings. Commands
            // whose can-execute reads the flag use the new value at their next re-query.
            ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled = !ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled;
            RaisePropertyChanged(() => OfflineModeString);
            RaisePropertyChanged(() => OfflineModeEnabled);
            RaisePropertyChanged("CanExecute");
        }

        #region ICommands
        #region Button commands

        #endregion Button commands
        #region Gui commands

        [DebuggerStepThrough]
        public void DoNav() { }
        [DebuggerStepThrough]
        public bool DoNavCanExecute() { return true; }

        [DebuggerStepThrough]
        public void DoGridWinds() { }
        [DebuggerStepThrough]
        public bool DoGridWindsCanExecute() { return true; }

        [DebuggerStepThrough]
        public bool DoExitCanExecute() { return true; }
        /// <summary>
        /// The can-execute methods that read OfflineModeEnabled disable online features while
        /// offline mode is on; their user parameter is not consulted.
        /// </summary>
        [DebuggerStepThrough]
        public bool DoCreateValmeToCanExecute(ASInterfaces.UserInterfaces.IUser user) { return !ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled; }
        [DebuggerStepThrough]
        public bool DoLaunchCrewBriefingCanExecute(ASInterfaces.UserInterfaces.IUser user) { return !ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled; }
        [DebuggerStepThrough]
        public bool DoLaunchAirportSuitabilityCanExecute(ASInterfaces.UserInterfaces.IUser user) { return !ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled; }
        [DebuggerStepThrough]
        public bool DoCreateMissionManagerCanExecute() { return false; }
        [DebuggerStepThrough]
        public bool DoLaunchCrewBriefingExtraCanExecute(ASInterfaces.UserInterfaces.IUser user) { return !ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled; }
        [DebuggerStepThrough]
        public bool DoLaunchDOSFlightLogEditorCanExecute(ASInterfaces.UserInterfaces.IUser user)
        {
            // Checks the current user rather than the command parameter, and CurrentUser must be
            // non-null here. The command is allowed when the user's name is null; otherwise only
            // if the rights manager grants the FlightLogLayout right for that name and password.
            // The next three methods follow the same pattern.
            var performFlightLogEditorCheck = true;
            var userName = CurrentUser.UserName;
            var password = CurrentUser.Password;
            if (userName != null)
            {
                performFlightLogEditorCheck = MUserRightsManager.Instance.IsRight(userName.UserName, password, EUserRightType.FlightLogLayout);
            }

            return performFlightLogEditorCheck;
        }
        [DebuggerStepThrough]
        public bool DoLaunchDOSFlightLogEditorChildCanExecute(ASInterfaces.UserInterfaces.IUser user)
        {
            var performFlightLogEditorChildCheck = true;
            var userName = CurrentUser.UserName;
            var password = CurrentUser.Password;
            if (userName != null)
            {
                performFlightLogEditorChildCheck = MUserRightsManager.Instance.IsRight(userName.UserName, password, EUserRightType.FlightLogLayout);
            }

            return performFlightLogEditorChildCheck;
        }
        [DebuggerStepThrough]
        public bool DoLaunchDOSAircraftEditorCanExecute(ASInterfaces.UserInterfaces.IUser user)
        {
            var performAircraftEditorCheck = true;
            var userName = CurrentUser.UserName;
            var password = CurrentUser.Password;
            if (userName != null)
            {
                performAircraftEditorCheck = MUserRightsManager.Instance.IsRight(userName.UserName, password, EUserRightType.FlightLogLayout);
            }

            return performAircraftEditorCheck;
        }
        [DebuggerStepThrough]
        public bool DoLaunchDOSAircraftEditorChildCanExecute(ASInterfaces.UserInterfaces.IUser user)
        {
            var performAircraftEditorChildCheck = true;
            var userName = CurrentUser.UserName;
            var password = CurrentUser.Password;
            if (userName != null)
            {
                performAircraftEditorChildCheck = MUserRightsManager.Instance.IsRight(userName.UserName, password, EUserRightType.FlightLogLayout);
            }

            return performAircraftEditorChildCheck;
        }

        /// <summary>
        /// Runs its checks in order: offline mode, the user (falling back to CurrentUser, since the
        /// parent button passes no parameter), the RunwayToRunway licence, then the rights check.
        /// Any failure disables the command.
        /// </summary>
        public bool DoLaunchDOSRWY2RWYEditorCanExecute(ASInterfaces.UserInterfaces.IUser user)
        {
            if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled)
                return false;

            if (user == null)
                user = CurrentUser;
            if (user == null)
                return false;

            // check licens first
            var performAircraftEditorCheck = true;

            var license = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(user, true);
            if (license == null || license.LicensedModules == null || !license.LicensedModules.RunwayToRunway)
                return false;

            var userName = user.UserName;
            var password = user.Password;
            if (userName != null)
            {
                performAircraftEditorCheck = MUserRightsManager.Instance.IsRight(userName.UserName, password, EUserRightType.FlightLogLayout);
            }

            return performAircraftEditorCheck;
        }

        /// <summary>
        /// Child buttons pass their own user as parameter, so a null user disables the command
        /// instead of falling back to CurrentUser.
        /// </summary>
        public bool DoLaunchDOSRWY2RWYEditorChildCanExecute(ASInterfaces.UserInterfaces.IUser user)
        {
            if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled)
                return false;

            if (user == null)
                return false;

            // check licens first
            var performAircraftEditorCheck = true;

            var license = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(user, true);
            if (license == null || license.LicensedModules == null || !license.LicensedModules.RunwayToRunway)
                return false;

            var userName = user.UserName;
            var password = user.Password;
            if (userName != null)
            {
                performAircraftEditorCheck = MUserRightsManager.Instance.IsRight(userName.UserName, password, EUserRightType.FlightLogLayout);
            }

            return performAircraftEditorCheck;
        }

        [DebuggerStepThrough]
        public bool DoCreateDatabasesViewCanExecute() { return true; }
        /// <summary>
        /// The route editor checks follow the same current-user pattern as the flight log editor
        /// checks above.
        /// </summary>
        [DebuggerStepThrough]
        public bool DoLaunchRouteEditorCanExecute(ASInterfaces.UserInterfaces.IUser user)
        {
            var performRouteEditorCheck = true;
            var userName = CurrentUser.UserName;
            var password = CurrentUser.Password;
            if (userName != null)
            {
                performRouteEditorCheck = MUserRightsManager.Instance.IsRight(userName.UserName, password, EUserRightType.FlightLogLayout);
            }

            return performRouteEditorCheck;
        }
        [DebuggerStepThrough]
        public bool DoLaunchRouteEditorChildCanExecute(ASInterfaces.UserInterfaces.IUser user)
        {
            var performRouteEditorChildCheck = true;
            var userName = CurrentUser.UserName;
            var password = CurrentUser.Password;
            if (userName != null)
            {
                performRouteEditorChildCheck = MUserRightsManager.Instance.IsRight(userName.UserName, password, EUserRightType.FlightLogLayout);
            }

            return performRouteEditorChildCheck;
        }
        [DebuggerStepThrough]
        public bool DoLaunchAirportInfoCanExecute(ASInterfaces.UserInterfaces.IUser user) { return !ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled; }
        [DebuggerStepThrough]
        public bool DoLaunchPPS8ManualCanExecute() { return true; }
        [DebuggerStepThrough]
        public bool DoLaunchPpsTechFaqCanExecute() { return true; }
        [DebuggerStepThrough]
        public bool DoLaunchPpsFlightPlanningFaqCanExecute() { return true; }
        [DebuggerStepThrough]
        public bool DoLaunchPPS8QuickReferenceCanExecute() { return true; }
        [DebuggerStepThrough]
        public bool DoLaunchCrewBriefingManualCanExecute() { return true; }
        [DebuggerStepThrough]
        public bool DoLaunchPPS8Tutorial1CanExecute() { return true; }
        [DebuggerStepThrough]
        public bool DoLaunchTeamViewerSupportCanExecute() { return true; }
        [DebuggerStepThrough]
        public bool DoLaunchHelpDownloadCanExecute() { return true; }
        [DebuggerStepThrough]
        public bool DoCreateContactsViewCanExecute() { return true; }

        [DebuggerStepThrough]
        public bool DoCreateTodaysGoogleEarthFlightsCanExecute(ASInterfaces.UserInterfaces.IUser user) { return true; }
        [DebuggerStepThrough]
        public bool DoCreateAirborneGoogleEarthFlightsCanExecute(ASInterfaces.UserInterfaces.IUser user) { return true; }

        #endregion Gui commands

        [DebuggerStepThrough]
        public bool DoLaunchOpsControlCanExecute() { return !ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled; }

        /// <summary>
        /// Returns at once while CanClose is false. Otherwise each tab's view model is closed, the
        /// shutdown state is written with the current local time, and the application exits with
        /// code 0.
        /// </summary>
        public void DoExit()
        {
            if (!CanClose)
                return;

            foreach (UserControl c in TabbedContentCollection)
            {
                var viewModel = c.DataContext as ASMainViewModelBase;
                if (viewModel != null)
                    viewModel.OnClose();
            }

            // The value written here is what LastPPS8ShutdownStateOK inspects at the next start.
            FlightPlanningSystem.ErrorReport.ErrorReportHelper.SetPPS8ShutdownState(System.DateTime.Now.ToString());

            App.Current.Shutdown(0);
        }

        #region ErrorReport Handling

        /// <summary>
        /// Last PPS8 shutdown state ok.
        /// </summary>
        /// <returns></returns>
        private bool LastPPS8ShutdownStateOK()
        {
            // Any exception is logged and reported as false, which also makes the constructor skip
            // creating the temp file cleaner.
            bool result = true;
            try
            {
                result = FlightPlanningSystem.ErrorReport.ErrorReportHelper.LastPPS8ShutdownStateOK;
                if (!result)
                {
                    m_Log.CriticalError("UNEXPECTED shutdown of PPS8 - Create and send an 'Error report' to SELNOTIX...");
                    HandleErrorReport(CurrentUser, FlightPlanningSystem.ErrorReport.ErrorReportType.UnexpectedShutdown);
                }

                // The stored state is cleared after reading, so the value seen at the next start
                // can only be one written after this point, such as by DoExit.
                FlightPlanningSystem.ErrorReport.ErrorReportHelper.SetPPS8ShutdownState("");
            }
            catch (Exception ex)
            {
                m_log.CriticalError("LastPPS8ShutdownStateOK - Error in handling Error report", ex);
                result = false;
            }

            return result;
        }

        /// <summary>
        /// The handle error report.
        /// </summary>
        /// <param name="user">The user.</param>
        /// <param name="reportType">Type of the report.</param>
        public void HandleErrorReport(ASInterfaces.UserInterfaces.IUser user, FlightPlanningSystem.ErrorReport.ErrorReportType reportType)
        {
            // A new ErrorReportHandler handles the report; completion comes back through
            // ErrorHandlingDoneEvent to HandleErrorReportIsDone.
            var dataObject = new FlightPlanningSystem.ErrorReport.ErrorReportDataObject(user, reportType);

            FlightPlanningSystem.ErrorReport.ErrorReportHandler errorReportHandler = new FlightPlanningSystem.ErrorReport.ErrorReportHandler();
            errorReportHandler.ErrorHandlingDoneEvent += HandleErrorReportIsDone;
            errorReportHandler.HandleErrorReport(dataObject);
        }

        /// <summary>
        /// Logs the handler's result and creates the temp file cleaner, which the constructor skips
        /// after an unclean shutdown.
        /// </summary>
        private void HandleErrorReportIsDone(string result)
        {
            m_Log.InfoFormat("CreateErrorReportFileAndSendReport - {0}", result);

            InitializeTempFileCleaner();
        }
        #endregion ErrorReport Handling

        /// <summary>
        /// Shows the application name and version.
        /// </summary>
        public void DoHelp()
        {
            var name = Assembly.GetExecutingAssembly().GetName();
            // Shows the executing assembly name followed by the version in parentheses.
            System.Windows.MessageBox.Show(string.Format("{0} ({1})", name.Name, SelnoTix.Utility.MelneVo.MelneVoLocator.Helper.Version), "Help!", MessageBoxButton.OK);
        }

        /// <summary>
        /// Shows the about view.
        /// </summary>
        public void DoAbout()
        {
            ShowAbout = true;
        }

        /// <summary>
        /// Hides the about view.
        /// </summary>
        public void DoCloseAbout()
        {
            ShowAbout = false;
        }

        public void SavePerformanceReport()
        {
            PerformanceReportLogger.SavePerformanceReport();
        }

        /// <summary>
        /// Enables SavePerformanceReportCommand only when PerformanceReportLogger reports that
        /// performance reporting is in use; IsSavePerformanceReport exposes the same value for
        /// bindings.
        /// </summary>
        public bool SavePerformanceReportCanExecute()
        {
            return PerformanceReportLogger.UsePerformanceReport;
        }

        public bool IsSavePerformanceReport
        {
            get { return SavePerformanceReportCanExecute(); }
        }

        /// <summary>
        /// Runs under a wait cursor: it refuses when offline, falls back to the settings' current
        /// user, refuses an invalid user, gets the flight menu link from the control panel service,
        /// and opens it through the shell. Connection and launch failures are logged and shown in
        /// dialogs, not thrown.
        /// </summary>
        public void LaunchCrewBriefing(ASInterfaces.UserInterfaces.IUser user = null)
        {
            using (new WindowWaitCursor())
            {
                if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled)
                {
                    System.Windows.MessageBox.Show("You must be online to use this function.");
                    return;
                }

                if (user == null)
                {
                    var appSettings = ASConfiguration.EApplication.GenericInstance.ApplicationSettings;
                    user = appSettings.GetCurrentUser();
                }

                if (!user.IsValid)
                {
                    System.Windows.MessageBox.Show("Invalid user credentials");
                    return;
                }

                var url = "";
                try
                {
                    url = WebServiceFactoryFacade.GetControlPanelService().GetCrewBriefingFlightMenuLink(user);
                }
                catch (Exception ex)
                {
                    var error = "Error connecting to CrewBriefing";

                    SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(MainViewModel)).Warning(error, ex);
                    System.Windows.MessageBox.Show("Failed to connect to Crew Briefing. Please try manually opening crew briefing through your browser or contact SELNOTIX", error, MessageBoxButton.OK, MessageBoxImage.Hand);
                }

                try
                {
                    Process.Start(url);
                }
                catch (Exception ex)
                {
                    string g = "Failed to start Crew Briefing link";
                    System.Windows.MessageBox.Show("Failed to start your web browser. Please try manually opening crew briefing or contact SELNOTIX", g, MessageBoxButton.OK, MessageBoxImage.Hand);
                    m_log.CriticalError(g, ex);
                }
            }
        }

        /// <summary>
        /// Same steps as LaunchCrewBriefing, using the extra link. A failure to get the link shows
        /// its message and is rethrown, and launch failures propagate to the command's caller.
        /// </summary>
        public void LaunchCrewBriefingExtra(ASInterfaces.UserInterfaces.IUser user = null)
        {
            using (new WindowWaitCursor())
            {
                if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled)
                {
                    System.Windows.MessageBox.Show("You must be online to use this function.");
                    return;
                }

                if (user == null)
                {
                    var appSettings = ASConfiguration.EApplication.GenericInstance.ApplicationSettings;
                    user = appSettings.GetCurrentUser();
                }

                if (!user.IsValid)
                {
                    System.Windows.MessageBox.Show("Invalid user credentials");
                    return;
                }

                var url = "";
                try
                {
                    url = WebServiceFactoryFacade.GetControlPanelService().GetCrewBriefingExtraLink(user);
                }
                catch (Exception ex)
                {
                    System.Windows.MessageBox.Show(ex.Message, "Unable to get link from Server", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                    throw ex;
                }

                try
                {
                    Process.Start(url);
                }
                catch(Exception e)
                {
                    throw e;
                }
            }
        }

        public void CreateValmeTo(ASInterfaces.UserInterfaces.IUser user = null)
        {
            CreateAmexsyViewer(user, true);
        }

        public void CreateAMEXSYCombinedViewer(ASInterfaces.UserInterfaces.IUser user = null)
        {
            CreateAmexsyViewer(user, true);
        }

        /// <summary>
        /// Without a user, the view model's CurrentUser is used. Module is cleared so the login is
        /// not tied to a module, and the viewer opens only after a successful login.
        /// </summary>
        void CreateAmexsyViewer(ASInterfaces.UserInterfaces.IUser user = null, bool combined = false)
        {
            if (user == null)
            {
                user = CurrentUser;
            }

            ModuleLogInViewModel.Module = null;
            ModuleLogInViewModel.AfterSuccessfullLogIn = () =>
            {
                OpenAmexsyViewer(user, combined);
            };
            ModuleLogInViewModel.PerformLogIn(user, true);           
        }

        /// <summary>
        /// The account-closed check runs before the launch; a failed check has already shown its
        /// message and stops here.
        /// </summary>
        void OpenAmexsyViewer(ASInterfaces.UserInterfaces.IUser user = null, bool combined = false)
        {
            var envCheck = new Infrastructure.EnviromenteCheck.AccountClosedCheck(user.CurrentAccount);
            var result = envCheck.CheckEnvironment();

            var hr = HandleEnviromenteCheck(result);
            if (hr == HandleEnviromenteCheckResult.Failed)
            {
                return;
            }

            OpenAmexsyViewerInSeparateWindow(user, combined);
        }

        /// <summary>
        /// The quoted ini file path is the only argument to ValmeTo.exe in the PPS8 program files
        /// directory, which is also the working directory. Any failure is wrapped in an
        /// ApplicationException with the message set just before the step.
        /// </summary>
        void OpenAmexsyViewerInSeparateWindow(ASInterfaces.UserInterfaces.IUser user, bool combined)
        {
            string errorMessage = "";

             try
             {
                errorMessage = "Unable to run AMEXSY";
                var processArguments = string.Format(@"""{0}""", GenerateAMEXSYIniFile(user, combined));
                var workingDirectory = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(PPSPrograms.PPS8).Path;
                SelnoTix.Legacy.Programs.StartProgram(Path.Combine(workingDirectory, "ValmeTo.exe"), workingDirectory, processArguments, false);
             }
             catch (Exception ex)
             {
                 throw new ApplicationException(errorMessage, ex);
             }
        }

        /// <summary>
        /// Writes two lines: "USER;&lt;name&gt;", then "USERLIST;" followed, when combined is true,
        /// by all CBUsers names joined with ';'. Example: user u1 with users u1 and u2, combined,
        /// gives "USER;u1" and "USERLIST;u1;u2". The file is overwritten on each launch, and its
        /// existence is checked afterwards.
        /// </summary>
        public string GenerateAMEXSYIniFile(ASInterfaces.UserInterfaces.IUser user, bool combined)
        {
            var iniFileBuilder = new StringBuilder();
            iniFileBuilder.AppendLine(string.Format("USER;{0}", user.UserName.UserName));
            string listMembers = combined ? String.Join(";", GetAllPPSNames()) : "";
            iniFileBuilder.AppendLine(string.Format("USERLIST;{0}", listMembers));
            var iniFile = Path.Combine(GetAMEXSYIniFilePath(), @"AMEXSY.ini");

            File.WriteAllText(iniFile, iniFileBuilder.ToString());

            if(!File.Exists(iniFile))
                throw new Exception("Error writing AMEXSY ini file");

            return iniFile;
        }

        /// <summary>
        /// Resolves the AMEXSY subfolder of the temp communications folder; if it does not exist,
        /// an ApplicationException is thrown and ends the launch.
        /// </summary>
        private string GetAMEXSYIniFilePath()
        {
            var amexsyCommPath = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder;
            var dirAmexsy = new ASDirectory(amexsyCommPath, @"AMEXSY", true);
            if(!dirAmexsy.Exists)
                throw new ApplicationException("AMEXSY communications folder doesn't exist");
            return dirAmexsy.Path;
        }

        /// <summary>
        /// Exceptions from the launcher propagate to the command's caller; the using block restores
        /// the cursor either way.
        /// </summary>
        public void LaunchDOSFlightLogEditor(ASInterfaces.UserInterfaces.IUser user)
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    var launcher = new ExternalAppLauncher();
                    launcher.StartDOSFlightLogEditor(user);
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }

        public void LaunchDOSAircraftEditor(ASInterfaces.UserInterfaces.IUser user)
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    var launcher = new ExternalAppLauncher();
                    launcher.StartDOSAircraftEditor(user);
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }

        /// <summary>
        /// Repeats the gating of DoLaunchDOSRWY2RWYEditorCanExecute at run time, with a dialog for
        /// each failure: offline, invalid user, missing RunwayToRunway licence. The target address
        /// comes from the RWY2RWYSettingsEndPointAddress app setting and is opened through the
        /// shell.
        /// </summary>
        public void LaunchDOSRWY2RWYEditor(ASInterfaces.UserInterfaces.IUser user = null)
        {
            using (new WindowWaitCursor())
            {
                if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled)
                {
                    System.Windows.MessageBox.Show("You must be online to use this function.");
                    return;
                }

                if (user == null)
                {
                    var appSettings = ASConfiguration.EApplication.GenericInstance.ApplicationSettings;
                    user = appSettings.GetCurrentUser();
                }

                if (!user.IsValid)
                {
                    System.Windows.MessageBox.Show("Invalid user credentials");
                    return;
                }

                var license = ASConfiguration.EApplication.GenericInstance.GetUserLicenseManager().GetUserLicense(user, true);
                if (license == null || license.LicensedModules == null || !license.LicensedModules.RunwayToRunway)
                {
                    System.Windows.MessageBox.Show("Invalid user credentials. This module is not licensed by the user.");
                    return;
                }

                var url = "";
                try
                {
                    url = ConfigurationManager.AppSettings["RWY2RWYSettingsEndPointAddress"];
                }
                catch (Exception ex)
                {
                    var error = "Error connecting to RWY2RWY";

                    SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(MainViewModel)).Warning(error, ex);
                    System.Windows.MessageBox.Show("Failed to connect to RWY2RWY settings. Please contact SELNOTIX", error, MessageBoxButton.OK, MessageBoxImage.Hand);
                }

                try
                {
                    Process.Start(url);
                }
                catch (Exception ex)
                {
                    m_log.Warning("Failed to start RWY2RWY link", ex);
                    System.Windows.MessageBox.Show("Failed to start your web browser. Please contact SELNOTIX", "Failed to start RWY2RWY", MessageBoxButton.OK, MessageBoxImage.Hand);
                }
            }
        }

        /// <summary>
        /// Manual, FAQ, quick reference and tutorial launchers delegate to ExternalAppLauncher and
        /// let its exceptions propagate.
        /// </summary>
        public void LaunchPPS8Manual()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    var launcher = new ExternalAppLauncher();
                    launcher.ShowPPSManuals();
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }

        public void LaunchPpsTechFaq()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    var launcher = new ExternalAppLauncher();
                    launcher.ShowPPSTechFaq();
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }

        public void LaunchPpsFlightPlanningFaq()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    var launcher = new ExternalAppLauncher();
                    launcher.ShowPPSFlightPlanningFaq();
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }
        public void LaunchPPS8QuickReference()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    var launcher = new ExternalAppLauncher();
                    launcher.StartPPS8QuickReference();
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }
        public void LaunchCrewBriefingManual()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    var launcher = new ExternalAppLauncher();
                    launcher.ShowCrewBriefingManuals();
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }

        public void LaunchPPS8Tutorial1()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    var launcher = new ExternalAppLauncher();
                    launcher.ShowVideoTutorials();
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }
        /// <summary>
        /// Opens a fixed download address with the shell's default handler; failures propagate to
        /// the caller.
        /// </summary>
        public void LaunchTeamViewerSupport()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    string url = @"http://www.vendor.example/Data/TeamViewer.exe";
                    try
                    {
                        // Start a browser
                        Process.Start(@url);
                    }
                    catch (Exception ex)
                    {
                        throw ex;
                    }
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }

        public void LaunchHelpDownload()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    string url = @"https://help.vendor.example/help-center";
                    try
                    {
                        // Start a browser
                        Process.Start(@url);
                    }
                    catch (Exception ex)
                    {
                        throw ex;
                    }
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }

        /// <summary>
        /// Opens the support page through the shell; failures are not caught here.
        /// </summary>
        public void CreateContactsView()
        {
            using (new WindowWaitCursor())
            {
                System.Diagnostics.Process.Start("https://www.vendor.example/get-support");
            }
        }

        /// <summary>
        /// Starts hct.exe from a fixed path under the Program Files folder; a missing file surfaces
        /// as an exception to the caller.
        /// </summary>
        public void LaunchHealthCheckTool()
        {
            using (new WindowWaitCursor())
            {
                try
                {
                    Process.Start(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "SELNOTIX\\PPS8\\Flightplanning\\hct.exe"));
                }
                catch (Exception e)
                {
                    throw e;
                }
            }
        }

        /// <summary>
        /// Runs every environment check without offering repair; the first failing check stops
        /// creation and sets module to null. Callers in this class test module for null rather than
        /// the returned bool.
        /// </summary>
        bool TryCreateModule(INonUserDependentModuleSpecification moduleSpec, out IModule module)
        {
            var enviromenteChecks = moduleSpec.GenerateEnviromenteChecks();
            foreach (var check in enviromenteChecks)
            {
                var result = check.CheckEnvironment();
                var hr = HandleEnviromenteCheck(result);
                if (hr == HandleEnviromenteCheckResult.Failed)
                {
                    module = null;
                    return false;
                }
            }
            module = moduleSpec.CreateModule();
            return false;
        }

        /// <summary>
        /// A null user falls back to the default user instance. A failing check may offer repair;
        /// if the user accepts, RepairEnvironment runs and its result is judged again without the
        /// check. A repair that still fails therefore shows an error and stops without a second
        /// prompt. Any failing check sets module to null and returns false.
        /// </summary>
        bool TryCreateModule(IUserDependentModuleSpecification moduleSpec, ASInterfaces.UserInterfaces.IUser user, out IModule module)
        {
            if (user == null)
            {
                if (ASConfiguration.EApplication.DefaultUserInstance != null)
                {
                    user = ASConfiguration.EApplication.DefaultUserInstance.User;
                }
            }

            var enviromenteChecks = moduleSpec.GenerateEnviromenteChecks(user);
            foreach (var check in enviromenteChecks)
            {
                var result = check.CheckEnvironment();
                var hr = HandleEnviromenteCheck(result, check);
                if (hr == HandleEnviromenteCheckResult.WantRepair)
                {
                    result = check.RepairEnvironment();
                    hr = HandleEnviromenteCheckResult.WantRepair;
                }

                // For a check that passed at once, re-judging the same result also passes, so only
                // repaired results can fail at this second evaluation.
                if (hr == HandleEnviromenteCheckResult.Failed || HandleEnviromenteCheck(result) == HandleEnviromenteCheckResult.Failed)
                {
                    module = null;
                    return false;
                }
            }

            module = moduleSpec.CreateModule(user);
            return true;
        }

        /// <summary>
        /// A result whose CanExecute is true counts as success. Otherwise the first issue of
        /// severity Error or above decides: with a check and a repairable issue the user chooses
        /// repair (WantRepair) or not (Failed); otherwise an error dialog is shown and Failed is
        /// returned. Issues below Error are ignored, so a result with only warnings counts as
        /// success.
        /// </summary>
        HandleEnviromenteCheckResult HandleEnviromenteCheck(EnvoirementCheckResult result, IEnviromenteCheck check = null)
        {
            if (result.CanExecute)
                return HandleEnviromenteCheckResult.Succeeded;

            foreach (var error in result.Result)
            {
                if (error.Severity >= SeverityLevel.Error)
                {
                    if (check != null && error.ShouldRequestRepair)
                    {
                        // First check if we want to try and repair
                        if (Xceed.Wpf.Toolkit.MessageBox.Show(string.Format("{0} \n\r(Error Code: {1})", error.UserMessage, error.ErrorCode), "Error loading module", MessageBoxButton.YesNo, MessageBoxImage.Hand) == MessageBoxResult.Yes)
                            return HandleEnviromenteCheckResult.WantRepair;
                        return HandleEnviromenteCheckResult.Failed;
                    }

                    Xceed.Wpf.Toolkit.MessageBox.Show(string.Format("{0} \n\r(Error Code: {1})", error.UserMessage, error.ErrorCode), "Error loading module", MessageBoxButton.OK, MessageBoxImage.Hand);
                    return HandleEnviromenteCheckResult.Failed;
                }
            }

            return HandleEnviromenteCheckResult.Succeeded;
        }

        /// <summary>
        /// Ignores null modules and modules without content. The content must be in
        /// TabbedContentCollection for CloseTab to find a valid index.
        /// </summary>
        private void CloseModule(IModule module)
        {
            if (module == null || module.Content == null)
                return;
            int tabIndex = TabbedContentCollection.IndexOf(module.Content);
            CloseTab(tabIndex);
        }

        /// <summary>
        /// A module that is already open, either the same instance or one CompareModules finds
        /// equal, is only activated and made current. Otherwise its content becomes a new selected
        /// tab, and the module is registered under its runtime type with HandleApplicationEvent
        /// subscribed. A module without content is not registered but still sets the current user.
        /// </summary>
        private void OpenModule(IModule module)
        {
            if (m_openModules.ContainsKey(module.GetType()))
            {
                if (m_openModules[module.GetType()].Contains(module) ||
                     m_openModules[module.GetType()].Any(m => CompareModules(m, module)))
                {
                    SetModuleActive(module);
                    SetCurrentUserFromModule(module);
                    return;
                }
            }

            if (module.Content != null)
            {
                TabbedContentCollection.Add(module.Content);
                // The tab is selected before the module is registered below, so the
                // SelectedTabContent setter finds no module for it and leaves the ribbon empty.
                // The next line sets the ribbon explicitly.
                SelectedTabContent = module.Content;
                DynamicRibbonContent = module.RibbonContent;
                RibbonContextTitle = module.ModuleSpecification.RibbonContextTitle;
                RaisePropertyChanged("TabbedContentCollection");

                if (!m_openModules.ContainsKey(module.GetType()))
                    m_openModules.Add(module.GetType(), new List<IModule>());

                var mods = m_openModules[module.GetType()];
                // The subscription is removed again in CloseTab, so each registered module has
                // exactly one handler attached while open.
                module.ApplicationEvent += HandleApplicationEvent;
                mods.Add(module);
                if (module is IUserDependentModule)
                    m_HaveAnyUserDependentModulesBeenLoaded = true;
            }

            // Runs for both new and contentless modules, switching the current user to a
            // user-dependent module's associated user.
            SetCurrentUserFromModule(module);
        }

        /// <summary>
        /// Compares the modules.
        /// </summary>
        /// <param name="module">The module.</param>
        /// <param name="otherModule">The other module.</param>
        /// <returns></returns>
        private bool CompareModules(IModule module, IModule otherModule)
        {
            // Two modules are equal when Equals says so, or when both are IUniqueDataModule with
            // non-null keys that compare equal with ==.
            if (module == null || otherModule == null)
                return false;
            if (module.Equals(otherModule))
                return true;

            var uniqueModule = module as IUniqueDataModule;
            var otherUniqueModule = otherModule as IUniqueDataModule;

            if (uniqueModule == null || otherUniqueModule == null)
                return false;

            if (uniqueModule.Key == null || otherUniqueModule.Key == null)
                return false;

            return uniqueModule.Key == otherUniqueModule.Key;
        }

        /// <summary>
        /// ShowDialog returns a nullable bool; only an explicit true opens the chosen .fplx file.
        /// </summary>
        private void OpenDraftFlight()
        {
            var ofd = new OpenFileDialog
            {
                DefaultExt = ".fplx",
                Filter = "PPS Draft Flights|*.fplx",
                Title = StringResources.RibbonStringResources.Ribbon_DraftFlight_OpenDialogTitle
            };

            var result = ofd.ShowDialog();
            if (result != null && (bool)result)
            {
                OpenDraftFlight(ofd.FileName);
            }
        }
        /// <summary>
        /// Names follow CBUsers order, which is sorted by user name when the list is loaded.
        /// </summary>
        private string[] GetAllPPSNames()
        {
            List<string> allCustomerNames = new List<string>();
            foreach (var c in CBUsers)
            {
                allCustomerNames.Add(c.UserName.UserName);
            }
            return allCustomerNames.ToArray();
        }


        /// <summary>
        /// The document commands are created on first access and re-queried when SelectedTabContent
        /// changes or the tab's view model raises its Can changed events.
        /// </summary>
        public RelayCommand OpenCommand
        {
            get
            {
                if (m_OpenCommand == null)
                {
                    m_OpenCommand = new RelayCommand(OpenDraftFlight);
                }

                return m_OpenCommand;
            }
        }

        public RelayCommand SaveCommand
        {
            get
            {
                if (m_SaveCommand == null)
                {
                    m_SaveCommand = new RelayCommand(HandleSave, CanSave);
                }

                return m_SaveCommand;
            }
        }

        public RelayCommand SaveAsCommand
        {
            get
            {
                if (m_SaveAsCommand == null)
                {
                    m_SaveAsCommand = new RelayCommand(HandleSaveAs, CanSaveAs);
                }

                return m_SaveAsCommand;
            }
        }

        public RelayCommand ExportAsCommand
        {
            get
            {
                if (m_ExportAsCommand == null)
                {
                    m_ExportAsCommand = new RelayCommand(HandleExportAs, CanExportAs);
                }

                return m_ExportAsCommand;
            }
        }

        public RelayCommand ShareCommand
        {
            get
            {
                if (m_ShareCommand == null)
                {
                    m_ShareCommand = new RelayCommand(HandleShare, CanShare);
                }

                return m_ShareCommand;
            }
        }

        /// <summary>
        /// Each handler repeats its Can check and throws InvalidOperationException if it fails,
        /// then forwards the call to the selected tab's ASMainViewModelBase.
        /// </summary>
        public void HandleSave()
        {
            if (!CanSave())
                throw new InvalidOperationException("Cannot save");

            (SelectedTabContent.DataContext as ASMainViewModelBase).Save();
        }

        public void HandleSaveAs()
        {
            if (!CanSaveAs())
                throw new InvalidOperationException("Cannot perform Save As");

            (SelectedTabContent.DataContext as ASMainViewModelBase).SaveAs();
        }

        public void HandleExportAs()
        {
            if (!CanExportAs())
                throw new InvalidOperationException("Cannot perform Export As");

            (SelectedTabContent.DataContext as ASMainViewModelBase).ExportAs();
        }

        public void HandleShare()
        {
            if (!CanShare())
                throw new InvalidOperationException("Cannot share");

            (SelectedTabContent.DataContext as ASMainViewModelBase).Share();
        }

        /// <summary>
        /// False when no tab is selected or its DataContext is not an ASMainViewModelBase;
        /// otherwise the tab's view model decides. The next three methods follow the same rule.
        /// </summary>
        public bool CanSave()
        {
            if (SelectedTabContent == null || !(SelectedTabContent.DataContext is ASMainViewModelBase))
                return false;
            return (SelectedTabContent.DataContext as ASMainViewModelBase).CanSave();
        }

        public bool CanSaveAs()
        {
            if (SelectedTabContent == null || !(SelectedTabContent.DataContext is ASMainViewModelBase))
                return false;
            return (SelectedTabContent.DataContext as ASMainViewModelBase).CanSaveAs();
        }


        public bool CanExportAs()
        {
            if (SelectedTabContent == null || !(SelectedTabContent.DataContext is ASMainViewModelBase))
                return false;
            return (SelectedTabContent.DataContext as ASMainViewModelBase).CanExportAs();
        }

        public bool CanShare()
        {
            if (SelectedTabContent == null || !(SelectedTabContent.DataContext is ASMainViewModelBase))
                return false;
            return (SelectedTabContent.DataContext as ASMainViewModelBase).CanShare();
        }

        // Handeling the application events

        private void HandleApplicationEvent(object sender, IApplicationEvent ev)
        {
            // Built-in identifiers are handled first: FlightLogCreated refreshes ExportAs, and
            // OpenModule and CloseModule act when Data is an IModule. Then every handler
            // registered for the identifier by module specifications runs, so one identifier can
            // have both effects.
            if (ev.EventIdentifier == "FlightLogCreated")
            {
                FlightLogCreated();
            }

            // Open module!
            if (ev.EventIdentifier == "OpenModule" && ev.Data is IModule)
            {
                OpenModule(ev.Data as IModule);
            }

            if (ev.EventIdentifier == "CloseModule" && ev.Data is IModule)
            {
                CloseModule(ev.Data as IModule);
            }

            if (ev != null && m_EventSubscriptions.ContainsKey(ev.EventIdentifier))
            {
                m_EventSubscriptions[ev.EventIdentifier].ForEach(a =>
                {
                    a.Invoke(sender, ev);
                });
            }
        }

        /// <summary>
        /// The refresh is queued on the UI dispatcher rather than run on the thread that raised the
        /// event.
        /// </summary>
        private void FlightLogCreated()
        {
            DispatcherHelper.UIDispatcher.BeginInvoke(new System.Action(() =>
            {
                ExportAsCommand.RaiseCanExecuteChanged();
            }));
        }

        /// <summary>
        /// Finds the tab that shows the module's content. If that content is not a tab, an
        /// IUniqueDataModule is matched against the tabs by type and key, and the matched tab is
        /// selected.
        /// </summary>
        private void SetModuleActive(IModule module)
        {
            if (module == null)
                return;

            int tabIndex = TabbedContentCollection.IndexOf(module.Content);
            if (tabIndex < 0)
            {
                var uniqueModule = module as IUniqueDataModule;
                if (uniqueModule != null)
                {
                    var foundTab = TabbedContentCollection.FirstOrDefault(c => ControlEqualsModule(c, uniqueModule));
                    if (foundTab != null)
                    {
                        tabIndex = TabbedContentCollection.IndexOf(foundTab);

                        if (tabIndex < 0)
                            return;
                    }
                }
            }

            SelectedTabContent = TabbedContentCollection[tabIndex];
        }

        /// <summary>
        /// A match requires the control's module to be an IUniqueDataModule of the same runtime
        /// type with an equal key, compared with ==.
        /// </summary>
        private bool ControlEqualsModule(UserControl userControl, IUniqueDataModule uniqueModule)
        {
            if (userControl == null || uniqueModule == null)
                return false;
            var thisUniqueModule = GetUniqueModule(userControl);
            if (thisUniqueModule == null)
                return false;
            return thisUniqueModule.GetType() == uniqueModule.GetType() && thisUniqueModule.Key == uniqueModule.Key;
        }

        /// <summary>
        /// Reads the module from the control's DataContext, supporting ASMainViewModelBase and
        /// MvvmModuleWrapperViewModel; any other DataContext gives null.
        /// </summary>
        private IUniqueDataModule GetUniqueModule(UserControl userControl)
        {
            if (userControl.DataContext is ASMainViewModelBase)
                return ((ASMainViewModelBase)userControl.DataContext).Module as IUniqueDataModule;
            else if (userControl.DataContext is MvvmFoundation.ModuleIntegration.MvvmModuleWrapperViewModel)
                return ((MvvmFoundation.ModuleIntegration.MvvmModuleWrapperViewModel)userControl.DataContext).Module as
                    IUniqueDataModule;
            else
                return null;
        }
        /// <summary>
        /// Refuses in offline mode, then opens a fixed address through the shell; launch failures
        /// are logged and shown in a dialog.
        /// </summary>
        public void LaunchOpsControl()
        {
            using (new WindowWaitCursor())
            {
                if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled)
                {
                    System.Windows.MessageBox.Show("You must be online to use this function.");
                    return;
                }

                var url = "";
                try
                {
                    url = @"http://opscontrol.vendor.example/";
                }
                catch (Exception ex)
                {
                    var error = "Error connecting to OpsControl";

                    SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(MainViewModel)).Warning(error, ex);
                    System.Windows.MessageBox.Show("Failed to connect to OpsControl. Please try manually opening OpsControl through your browser or contact SELNOTIX", error, MessageBoxButton.OK, MessageBoxImage.Hand);
                }

                try
                {
                    Process.Start(url);
                }
                catch (Exception ex)
                {
                    string g = "Failed to open OpsControl";
                    System.Windows.MessageBox.Show("Failed to start your web browser. Please try manually opening OpsControl or contact SELNOTIX", g, MessageBoxButton.OK, MessageBoxImage.Hand);
                    m_log.CriticalError(g, ex);
                }
            }
        }

        #region Ribbon

        /// <summary>
        /// Stores the pair in _moduleOpenSpecs and returns it for use as a button's command
        /// parameter.
        /// </summary>
        private ModuleOpenSpecificationObject CreateAndAddModuleOpenSpec(IModuleSpecification moduleSpec, ASInterfaces.UserInterfaces.IUser user)
        {
            var spec = new ModuleOpenSpecificationObject() { ModuleSpecificatin = moduleSpec, User = user };
            _moduleOpenSpecs.Add(spec);
            return spec;
        }

        /// <summary>
        /// Places the home and data pages first. Then each specification with a
        /// RibbonLaunchDefinition, in descending OrderPriority, gets a big button on the page and
        /// group it names; missing pages and groups are created. Groups are looked up by name
        /// across all pages, so a definition naming an existing group adds to it whatever page it
        /// names. The result replaces ConstantPageSource and is rebuilt when users are reloaded.
        /// </summary>
        private void InitConstantPageSource()
        {
            // The new page group!
            var pgs = new ASRibbonPageGroup();
            // The new pages... We want to move the home page first!
            var homePage = CreateHomeRibbonPage();
            var dataPage = CreateDataRibbonPage();
            pgs.Pages.Add(homePage);
            pgs.Pages.Add(dataPage);
            // Add the rests
            Dictionary<string, ARibbonGroup> usedGroups = new Dictionary<string, ARibbonGroup>();
            // Built-in group names must be distinct: Dictionary.Add throws on a repeated name.
            Dictionary<string, ARibbonPage> usedPages = new Dictionary<string, ARibbonPage>();

            usedPages.Add(homePage.Text, homePage);
            usedPages.Add(dataPage.Text, dataPage);

            foreach (var ggroup in homePage.Groups.Union(dataPage.Groups))
            {
                usedGroups.Add(ggroup.Text, ggroup);
            }

            // Sorted by descending OrderPriority; the edit group is re-sorted ascending further
            // down.
            _moduleSpecs = ModuleContainer.Modules.ResolveAll<IModuleSpecification>()
                            .OrderByDescending(e => e.LaunchDefintion.OrderPriority).ToList();

            foreach (var e in _moduleSpecs)
            {
                // Every specification is stamped with the running version, including those without
                // a ribbon definition.
                e.PPS8ProgramVersion = ApplicationVersionString;
                if (e.LaunchDefintion is RibbonLaunchDefinition)
                {
                    var ribbonDef = e.LaunchDefintion as RibbonLaunchDefinition;

                    ARibbonPage page;
                    if (!usedPages.ContainsKey(ribbonDef.PageName))
                    {
                        // A page created here starts with an empty group collection, and groups
                        // are added to it only when their name is new.
                        page = new ARibbonPage() { Text = ribbonDef.PageName, Groups = new ObservableCollection<ARibbonGroup>() };
                        usedPages.Add(ribbonDef.PageName, page);
                    }
                    else
                    {
                        page = usedPages[ribbonDef.PageName];
                    }

                    ARibbonGroup group;
                    if (!usedGroups.ContainsKey(ribbonDef.GroupName))
                    {
                        var g = new ARibbonGroup() { Text = ribbonDef.GroupName };
                        group = g;
                        usedGroups[ribbonDef.GroupName] = group;
                        page.Groups.Add(group);
                    }
                    else
                    {
                        group = usedGroups[ribbonDef.GroupName];
                    }

                    var button = new ARibbonBigButtonItem() { Text = e.LaunchDefintion.ButtonTitle, LargeImage = e.LaunchDefintion.Image, OrderPriority = e.LaunchDefintion.OrderPriority };

                    // A user-dependent button opens its specification with a null user, which
                    // falls back to the default user instance. Specifications marked
                    // StartAsMultipleUsers also get one child button per user when there is more
                    // than one user.
                    if (e is IUserDependentModuleSpecification)
                    {
                        ICommand command = new RelayCommand<IModuleSpecification>(OpenFromModuleSpecification, CanExecute);
                        if ((e as IUserDependentModuleSpecification).StartAsMultipleUsers)
                        {
                            button.Children = CreateUserSpecificButtons(ribbonDef.UserChildTemplate, (IUserDependentModuleSpecification)e);
                        }
                        button.Command = command;
                        button.CommandParameter = e as IUserDependentModuleSpecification;
                    }
                    else if (e is INonUserDependentModuleSpecification)
                    {
                        var nonUserDepSpec = e as INonUserDependentModuleSpecification;
                        button.Command = new RelayCommand<IModuleSpecification>(OpenFromModuleSpecification, CanExecute);
                        button.CommandParameter = nonUserDepSpec;
                    }

                    group.Items.Add(button);
                }
            }

            // Ok... since we want to hardcode the order.. lets change some "non-ordered items"
            var tItem = usedGroups["Flight Planning"].Items.First();
            // A group named "Flight Planning" must exist by now, or the indexer throws. Its first
            // item is moved to the end, behind any buttons added from module specifications.
            usedGroups["Flight Planning"].Items.Remove(tItem);
            usedGroups["Flight Planning"].Items.Add(tItem);

            // The edit group is re-sorted ascending by OrderPriority, placing the built-in buttons
            // (priorities 2 and 5) among the module buttons. Example: module buttons with 1 and 3
            // give the order 1, 2, 3, 5.
            var newGroupItems = new ObservableCollection<ARibbonBase>(usedGroups[StringResources.RibbonStringResources.Ribbon_DataPage_EditGroup].Items.OrderBy(e => e.OrderPriority));

            usedGroups[StringResources.RibbonStringResources.Ribbon_DataPage_EditGroup].Items = newGroupItems;

            ConstantPageSource = pgs;
        }

        /// <summary>
        /// Enables a specification button only for a non-null specification whose CanExecute is
        /// true.
        /// </summary>
        private bool CanExecute(IModuleSpecification specification)
        {
            return specification != null && specification.CanExecute;
        }

        /// <summary>
        /// Groups are added in display order: flight planning, crew briefing, ops control, other
        /// information.
        /// </summary>
        private ARibbonPage CreateHomeRibbonPage()
        {
            var result = new ARibbonPage(StringResources.RibbonStringResources.Ribbon_HomePage, true);
            var pageOneGroupOne = CreateFlightplanningRibbonGroup();
            result.Groups.Add(pageOneGroupOne);

            var pageOneGroupTwo = CreateCrewbriefingRibbonGroup();
            result.Groups.Add(pageOneGroupTwo);

            var opsControlGroup = CreateOpsControlRibbonGroup();
            result.Groups.Add(opsControlGroup);

            var pageOneGroupSix = CreateOtherInfoRibbonGroup();
            result.Groups.Add(pageOneGroupSix);

            return result;
        }

        /// <summary>
        /// Returns null for at most one user, so single-user installs get no child buttons. A
        /// child's text is the template up to the first "&lt;USER&gt;" (searched in the upper-cased
        /// template), followed by the account ICAO_ID and the UserName separated by a space. A
        /// template without the marker gets the ICAO_ID appended. Every child shares the given
        /// command and passes its user as parameter.
        /// </summary>
        public ObservableCollection<ARibbonBase> CreateUserSpecificButtons(string txt, ICommand command)
        {
            if (CBUsers.Count <= 1)
                return null;

            var result = new ObservableCollection<ARibbonBase>();

            foreach (var user in CBUsers)
            {
                var newButton = new ARibbonSmallButtonItem();

                var searchText = "<USER>";
                var ix = txt.ToUpper().IndexOf(searchText);

                if (ix >= 0)
                {
                    newButton.Text = txt.Substring(0, ix);
                    if (txt.Length >= ix + searchText.Length)
                    {
                        newButton.Text += string.Format("{0} {1}", user.CurrentAccount.ICAO_ID, user.UserName);
                    }
                }
                else
                {
                    newButton.Text = txt + user.CurrentAccount.ICAO_ID;
                }



                newButton.Command = command;
                newButton.CommandParameter = user;

                result.Add(newButton);
            }
            return result;
        }

        /// <summary>
        /// Uses the same text rules, but each child gets its own command carrying a
        /// ModuleOpenSpecificationObject for its user, so the module opens for the clicked user.
        /// </summary>
        public ObservableCollection<ARibbonBase> CreateUserSpecificButtons(string txt, IUserDependentModuleSpecification moduleSpec)
        {
            if (CBUsers.Count <= 1)
                return null;

            var result = new ObservableCollection<ARibbonBase>();

            foreach (var user in CBUsers)
            {
                var newButton = new ARibbonSmallButtonItem();

                var searchText = "<USER>";
                var ix = txt.ToUpper().IndexOf(searchText);

                if (ix >= 0)
                {
                    newButton.Text = txt.Substring(0, ix);
                    if (txt.Length >= ix + searchText.Length)
                    {
                        newButton.Text += string.Format("{0} {1}", user.CurrentAccount.ICAO_ID, user.UserName);
                    }
                }
                else
                {
                    newButton.Text = txt + user.CurrentAccount.ICAO_ID;
                }

                var moduleOpenObject = CreateAndAddModuleOpenSpec(moduleSpec, user);

                ICommand command = new RelayCommand<ModuleOpenSpecificationObject>(OpenFromModuleSpecification);
                newButton.Command = command;
                newButton.CommandParameter = moduleOpenObject;

                result.Add(newButton);
            }
            return result;
        }

        private ARibbonGroup CreateFlightplanningRibbonGroup()
        {
            var ribbonGroupOne = new ARibbonGroup(StringResources.RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup);
            // The parent button and its per-user children share CreateValmeToCommand; the children
            // pass their user as parameter.
            var pageOneGroupOneItemTwoB = new ARibbonBigButtonItem(StringResources.RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_AmexsyItem, (ICommand)CreateValmeToCommand, "Amexsy.png");
            pageOneGroupOneItemTwoB.Children = CreateUserSpecificButtons(StringResources.RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_AmexsyItem_User, (ICommand)CreateValmeToCommand);
            ribbonGroupOne.Items.Add(pageOneGroupOneItemTwoB);
            return ribbonGroupOne;
        }

        private ARibbonGroup CreateOpsControlRibbonGroup()
        {
            var ribbonGroupOne = new ARibbonGroup(StringResources.RibbonStringResources.Ribbon_HomePage_OpsControlGroup);
            var pageOneGroupOneItemTwo = new ARibbonBigButtonItem(StringResources.RibbonStringResources.Ribbon_HomePage_OpsControlGroup_OpsControlItem, (ICommand)LaunchOpsControlCommand, "OpsControl.png");
            ribbonGroupOne.Items.Add(pageOneGroupOneItemTwo);
            return ribbonGroupOne;
        }

        private ARibbonGroup CreateOtherInfoRibbonGroup()
        {
            var ribbonGroupSix = new ARibbonGroup(StringResources.RibbonStringResources.Ribbon_HomePage_OtherInformationGroup);

            var pageOneGroupSixItemOne = new ARibbonBigButtonItem(StringResources.RibbonStringResources.Ribbon_HomePage_OtherInformationGroup_GEAirborneFlights, (ICommand)LaunchAirborneGoogleEarthFlights, "Google-Earth-Flights.png");
            pageOneGroupSixItemOne.Children = CreateUserSpecificButtons(StringResources.RibbonStringResources.Ribbon_HomePage_OtherInformationGroup_GEAirborneFlights_User, (ICommand)LaunchAirborneGoogleEarthFlights);
            var pageOneGroupSixItemTwo = new ARibbonBigButtonItem(StringResources.RibbonStringResources.Ribbon_HomePage_OtherInformationGroup_GETodaysFlights, (ICommand)LaunchTodaysGoogleEarthFlights, "Google-Earth-Flights.png");
            pageOneGroupSixItemTwo.Children = CreateUserSpecificButtons(StringResources.RibbonStringResources.Ribbon_HomePage_OtherInformationGroup_GETodaysFlights_User, (ICommand)LaunchTodaysGoogleEarthFlights);
            ribbonGroupSix.Items.Add(pageOneGroupSixItemOne);
            ribbonGroupSix.Items.Add(pageOneGroupSixItemTwo);
            return ribbonGroupSix;
        }

        private ARibbonGroup CreateCrewbriefingRibbonGroup()
        {
            var pageOneGroupTwo = new ARibbonGroup(StringResources.RibbonStringResources.Ribbon_CrewBriefingPage_CrewBriefingGroup);
            var pageOneGroupTwoItemOne = new ARibbonBigButtonItem(StringResources.RibbonStringResources.Ribbon_CrewBriefingPage_CrewBriefingGroup_OpenCBItem, (ICommand)LaunchCrewBriefingCommand, "Open-CrewBriefing.png");
            pageOneGroupTwoItemOne.Children = CreateUserSpecificButtons(StringResources.RibbonStringResources.Ribbon_CrewBriefingPage_CrewBriefingGroup_OpenCBItem_User, (ICommand)LaunchCrewBriefingCommand);
            pageOneGroupTwo.Items.Add(pageOneGroupTwoItemOne);
            var pageOneGroupTwoItemTwo = new ARibbonBigButtonItem(StringResources.RibbonStringResources.Ribbon_CrewBriefingPage_CrewBriefingGroup_OpenCBXItem, (ICommand)LaunchCrewBriefingExtraCommand, "Open-CrewBriefing-Extra.png");
            pageOneGroupTwoItemTwo.Children = CreateUserSpecificButtons(StringResources.RibbonStringResources.Ribbon_CrewBriefingPage_CrewBriefingGroup_OpenCBXItem_User, (ICommand)LaunchCrewBriefingExtraCommand);
            pageOneGroupTwo.Items.Add(pageOneGroupTwoItemTwo);

            return pageOneGroupTwo;
        }

        /// <summary>
        /// The data page holds the edit group and an NAV group that starts empty; module
        /// specifications naming the NAV group fill it.
        /// </summary>
        private ARibbonPage CreateDataRibbonPage()
        {
            var result = new ARibbonPage(StringResources.RibbonStringResources.Ribbon_DataPage, false);
            var dataGroupOne = CreateEditRibbonGroup();
            result.Groups.Add(dataGroupOne);

            var dataGroupFour = CreateNAVRibbonGroup();
            result.Groups.Add(dataGroupFour);

            return result;
        }

        private ARibbonGroup CreateEditRibbonGroup()
        {
            var dataGroupOne = new ARibbonGroup(StringResources.RibbonStringResources.Ribbon_DataPage_EditGroup);
            var dataGroupOneItemTwo = new ARibbonBigButtonItem(StringResources.RibbonStringResources.Ribbon_DataPage_EditGroup_EditFlightLogLayoutItem, (ICommand)LaunchDOSFlightLogEditorCommand, "Edit-Flightlog-Layout.png");
            // OrderPriority 2 and 5 set where these built-in buttons land when
            // InitConstantPageSource sorts the edit group.
            dataGroupOneItemTwo.OrderPriority = 2;
            dataGroupOneItemTwo.Children = CreateUserSpecificButtons(StringResources.RibbonStringResources.Ribbon_DataPage_EditGroup_EditFlightLogLayoutItem_User, (ICommand)LaunchDOSFlightLogEditorCommand);
            dataGroupOne.Items.Add(dataGroupOneItemTwo);
            var ribbonGroupFourItemSeven = new ARibbonBigButtonItem(StringResources.RibbonStringResources.Ribbon_DataPage_EditGroup_EditRWY2RWYConfigurationsItem, (ICommand)LaunchDOSRWY2RWYEditorCommand, "Runway2runway.png");
            ribbonGroupFourItemSeven.OrderPriority = 5;
            // The children use the Child command, whose can-execute needs the user each child
            // passes. The parent uses the command that falls back to CurrentUser.
            ribbonGroupFourItemSeven.Children = CreateUserSpecificButtons(StringResources.RibbonStringResources.Ribbon_DataPage_EditGroup_EditRWY2RWYConfigurationsItem_User, (ICommand)LaunchDOSRWY2RWYEditorChildCommand);
            dataGroupOne.Items.Add(ribbonGroupFourItemSeven);
            return dataGroupOne;
        }

        private ARibbonGroup CreateNAVRibbonGroup()
        {
            return new ARibbonGroup(StringResources.RibbonStringResources.Ribbon_DataPage_NavDataGroup);
        }

        #endregion Ribbon
        #endregion ICommands
    }
}
