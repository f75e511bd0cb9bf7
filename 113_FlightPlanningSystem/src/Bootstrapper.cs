/*
 * Startup sequence for the desktop flight-planning application, supplying the overrides that a
 * base bootstrapper invokes to check the environment, register modules, services, web-service
 * factories and domain locators, and warm up costly resources. ExecuteMandatoryEnvoirementChecks
 * works out from the installed users, the accounts and the shared data folder whether a
 * configuration wizard must run. It then runs the user and shared-data checks, starts the tray
 * helper when it is absent, copies a missing summary file into each account and uploads user info
 * in the background. When a default user exists, InitializeAsyncLoad starts low-priority threads
 * that load navigation data, pre-create views on the UI dispatcher and build a nav lookup service.
 * The web-service specification builders read endpoint URLs from app settings and share one proxy
 * specification builder fed from the same proxy settings.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography.X509Certificates;
using System.Threading;
using System.Windows;
using SelnoTix.BusinessLogic.OverflightCost;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.MainLogDataHelper;
using SelnoTix.Domain.ASFlight.NMValidationHandling;
using SelnoTix.Domain.ASFlight.NMValidationHandling.Interfaces;
using SelnoTix.Domain.ASFlight.PPSEXECalculation;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.WebServiceFactory;
using SelnoTix.Foundation.ASWebServices.WebServiceSpecification;
using SelnoTix.FlightList;
using SelnoTix.FlightPlanning;
using SelnoTix.FlightPlanning.View;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.CalculationLog;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.FuelComparers;
using SelnoTix.FlightPlanning.ViewModel.PDPPlanning.Interfaces;
using FlightPlanningSystem.ViewModel;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.Legacy;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.UIUtilities;
using SelnoTix.UIUtilities.ASAircraftSelector;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using SelnoTix.UIUtilities.PDFViewer;
using SelnoTix.UIUtilities.TelerikExtensions;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Applications.ICAOFlightPlanningLite;
using ASConfiguration;
using ASInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.AcuKwikViewer;
using SelnoTix.DataEditor;
using SelnoTix.EtopsAreaManager;
using FlightAgenda;
using FlowInformationAndTracks;
using GalaSoft.MvvmLight.Threading;
using Infrastructure;
using Infrastructure.BaseClasses;
using NavDatabaseViewer;
using RouteCalculation;
using SelnoTix.RouteEditor;
using Telerik.Windows.Controls;
using UploadDocuments;
using WPFModule.AirportInformation.Resources;
using Xceed.Wpf.Toolkit;
using PPSToCrewBriefingSrv = SelnoTix.Foundation.ASWebServices.Interfaces.IPPSToCrewBriefingService;
using Unity;
using Unity.Injection;
using ASWebServices = SelnoTix.Foundation.ASWebServices;
using TelerikPdfViewer = SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer;

namespace FlightPlanningSystem
{
    /// <summary>
    /// Concrete bootstrapper for this application; the public and protected members are overrides
    /// of the base class, and the private members are helpers they call.
    /// </summary>
    public class Bootstrapper : BootstrapperBase
    {
        /// <summary>
        /// One static logger used by every method here, including the lambdas that run on
        /// background threads and tasks.
        /// </summary>
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(Bootstrapper));

        #region Bootstrapper : Overrides
        /// <summary>
        /// Kicks off work that may finish after startup continues: the certificate callback is set
        /// right away, and everything else only runs when a default user exists.
        /// </summary>
        public override void InitializeAsyncLoad()
        {
            // Replaces the process-wide server certificate callback for ServicePointManager
            // connections, so later HTTPS calls accept a certificate only when SSL policy reported
            // no errors at all.
            ServicePointManager.ServerCertificateValidationCallback = new RemoteCertificateValidationCallback(
                    delegate (object sender, X509Certificate cert, X509Chain chain, SslPolicyErrors policyErr)
                    {
                        return policyErr == SslPolicyErrors.None;
                    }
                );

            // Without a default user none of the preloading runs: no weather load, no navigation
            // data, no view warm-up.
            if(ASConfiguration.EApplication.DefaultUserInstance != null)
            {
                // The weather loader is started before the threads below, on whatever thread this
                // override runs on.
                WxLoader.AsyncLoad();
                
                // Dedicated thread for navigation data, so the slow read never blocks the caller
                // of this override.
                new System.Threading.Thread(() =>
                {
                    try
                    {
                        // The same GUID is passed to the start and end calls, so LoadEnded closes
                        // exactly the progress entry opened here.
                        Guid theLoadGuid = Guid.NewGuid();
                        s_Log.Info("Started reading NAV2 data");
                        try
                        {
                            // Opens a progress entry under the key "nav2dataaccess", which
                            // LoadEnded later closes with the same key and GUID.
                            ASLoadHelper.StartManualDeterminateLoad("nav2dataaccess", "Loading NAV2 data", theLoadGuid);
                            // The accessor is called only for the side effect of building the data
                            // for the current UTC time; GC.KeepAlive keeps the returned object
                            // reachable so the call is not treated as dead code.
                            GC.KeepAlive(NavigationDataManagerAccessor.Instance(DateTime.UtcNow, false));
                        }
                        catch (Exception ex)
                        {
                            // Read failures are logged at info level, with the full exception text
                            // only at debug level, and startup is not interrupted.
                            s_Log.Info("An exception occurred reading NAV2 data");
                            s_Log.Debug(ex.ToString());
                        }
                        finally
                        {
                            // Runs whether or not the read threw, so the progress entry is always
                            // closed and the indicator cannot stay stuck.
                            ASLoadHelper.LoadEnded("nav2dataaccess", theLoadGuid);
                        }
                        s_Log.Info("Finished reading NAV2 data");
                    }
                    catch (Exception ex)
                    {
                        // The outer catch covers the steps outside the inner block, such as
                        // LoadEnded or the logging itself throwing, and keeps any exception from
                        // escaping the thread.
                        s_Log.CriticalError("Failed to load NAV2 data", ex);
                    }

                })
                {
                    // A background thread does not keep the process alive at shutdown, lowest
                    // priority yields to the UI, and the appended new GUID gives each start a
                    // distinct thread name.
                    IsBackground = true,
                    Name = "Bootstrapper.InitializeAsyncLoad" + Guid.NewGuid().ToString(),
                    Priority = System.Threading.ThreadPriority.Lowest
                }.Start();

                // Pre-Instantiate UI Immediately after initialization
                new System.Threading.Thread(() =>
                {
                    // This thread and the next set only Priority, so they keep the default
                    // foreground setting, unlike the navigation thread above.
                    PreloadUIComponents();
                })
                {
                    Priority = System.Threading.ThreadPriority.Lowest
                }.Start();

                // Pre instantiate the nav lookup service
                new System.Threading.Thread(() =>
                {
                    PreloadNavLookupService();
                })
                {
                    Priority = System.Threading.ThreadPriority.Lowest
                }.Start();
            }
        }

        #region Pre-Instantiate methods
        /// <summary>
        /// Builds a lookup service for the current local time and discards it; only the side
        /// effects of construction are wanted.
        /// </summary>
        private void PreloadNavLookupService()
        {
            new NavLookup.NavLookupService(DateTime.Now);
        }

        /// <summary>
        /// WPF controls must be created on the UI thread, so each view is built through the
        /// dispatcher. Invoke is synchronous, so this background thread waits for each view in
        /// turn.
        /// </summary>
        private void PreloadUIComponents()
        {
            // Posting one call per view instead of one combined call lets the dispatcher handle
            // other queued UI work between the constructions.
            DispatcherHelper.UIDispatcher.Invoke(() => { PreloadPdfViewer(); });
            DispatcherHelper.UIDispatcher.Invoke(() => { PreloadMapView(); });
            DispatcherHelper.UIDispatcher.Invoke(() => { PreloadFlightEnvelopeView(); });
            DispatcherHelper.UIDispatcher.Invoke(() => { PreloadATCSheetView(); });
            DispatcherHelper.UIDispatcher.Invoke(() => { PreloadRadGridView(); });
            DispatcherHelper.UIDispatcher.Invoke(() => { PreloadAirportSelector(); });
            DispatcherHelper.UIDispatcher.Invoke(() => { PreloadAircraftSelector(); });
            DispatcherHelper.UIDispatcher.Invoke(() => { PreloadEditRouteView(); });
            DispatcherHelper.UIDispatcher.Invoke(() => { PreloadBasicFlightView(); });
        }

        private void PreloadPdfViewer()
        {
            // Creates a throwaway viewer with a new empty user object and a fixed name; the
            // instance is dropped right after construction.
            new TelerikPdfViewer.Viewer(new EUser(), "DummyViewer");
        }

        private void PreloadMapView()
        {
            // Prefers the current user; when there is none, it falls back to the first installed
            // user, which is null when no users are installed.
            IUser user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetCurrentUser();
            if (user == null)
            {
                user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().FirstOrDefault();
            }
            new SelnoTix.FlightPlanning.View.PreviewItem_MapView(user);
        }

        private void PreloadFlightEnvelopeView()
        {
            // Construction alone is the goal here and in the preload methods below; none of the
            // instances is kept.
            new FlightEnvelopeView();
        }

        private void PreloadATCSheetView()
        {
            new FlightATCInfoView();
        }

        private void PreloadRadGridView()
        {
            new RadGridView();
        }

        private void PreloadAirportSelector()
        {
            new ASAirportSelector2();
        }

        private void PreloadAircraftSelector()
        {
            new ASAircraftSelector();
        }

        private void PreloadEditRouteView()
        {
            new EditRouteView();
        }

        private void PreloadBasicFlightView()
        {
            new BasicDataView();
        }
        #endregion

        /// <summary>
        /// Returns true only when the configured shared data path is non-blank and the directory
        /// exists; any exception while reading settings or probing the disk yields false.
        /// </summary>
        private bool IsSharedDataPPSFolderExists()
        {

            try
            {
                // Reading SharedDataPath can throw, for example while settings are incomplete,
                // which is why the whole probe sits inside the try.
                string sharedDataPath = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.SharedDataPath.Path;

                if (!string.IsNullOrWhiteSpace(sharedDataPath) && Directory.Exists(sharedDataPath))
                {
                    return true;
                }
            }
            catch (Exception)
            {
            }

            return false;
        }

        //SSO-1318 - Method to insert the missing Flt_Sum.txt file in the user account folder(ProgramData)
        private void CheckAfterAndInsertMissingFiles(ICollection<IAccount> accounts)
        {
            try
            {

                //Get the location of the file from where it has to be copied
                string fileName = "flt_sum.txt";
                // The source copy lives in the "Configuration" subfolder of the program directory
                // for the default configuration, and every account shares that one source file.
                var srcFilePath = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(PPSPrograms.PPSDefaultConfig);
                string srcFileFullPath = Path.Combine(new ASDirectory(srcFilePath, @"Configuration", false).Path, fileName);

                // For each account the destination is that account's shared Configuration data
                // directory, and the file name stays the same.
                foreach (IAccount account in accounts)
                {
                    // get each account 
                    // get file path where it has to be copied
                    // if file does not exists in destination copy it from source

                    string desFileFullPath = Path.Combine(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(PPSDataType.Configuration, account).Path, fileName);
                    // Existing files are never overwritten; a copy happens only when the
                    // destination lacks the file.
                    if (!File.Exists(desFileFullPath))
                    {
                        // If the source file is itself missing, the account is skipped silently
                        // and the loop goes on.
                        if (File.Exists(srcFileFullPath))
                        {
                            File.Copy(srcFileFullPath, desFileFullPath);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // One exception, for example a missing destination directory, ends the loop, so
                // the remaining accounts are not processed; it is logged but not rethrown.
                s_Log.FatalErrorFormat("CheckAfterAndInsertMissingFiles: {0}", e.Message);

            }
        }

        /// <summary>
        /// Returns false to halt startup and true to continue. The wizard decision is made first,
        /// then the user check, then the shared-data check, and only after those do the tray,
        /// file-copy and upload steps run.
        /// </summary>
        protected override bool ExecuteMandatoryEnvoirementChecks()
        {
            // Both collections are read once and reused below; the accounts collection is passed
            // on to the missing-file copy.
            var users = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers();
            var accounts = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts();
            // An empty config name means nothing is missing, and then no wizard prompt appears.
            var wizardConfigFileName = "";
            bool runPPSWizard = false;

            // The branches are tested in order, so the first match wins. Example: 0 users, 0
            // accounts and the folder present fails this test and picks
            // UserAccountWizardConfig.xml in the next branch.
            if (users.Count == 0 && accounts.Count == 0 && !IsSharedDataPPSFolderExists())
            {
                wizardConfigFileName = "CompleteWizardConfig.xml";
                runPPSWizard = true;
            }
            else if (users.Count == 0 && accounts.Count == 0)
            {
                wizardConfigFileName = "UserAccountWizardConfig.xml";
                runPPSWizard = true;
            }
            else if (users.Count == 0)
            {
                // Only the users-missing case sets runPPSWizard to false; it leads to the
                // non-elevated launch followed by application shutdown.
                wizardConfigFileName = "UserWizardConfig.xml";
                runPPSWizard = false;
            }
            else if (accounts.Count == 0)
            {
                // Users exist but accounts do not, so only the account part of the wizard is
                // chosen, with an elevated launch.
                wizardConfigFileName = "AccountWizardConfig.xml";
                runPPSWizard = true;
            }
            else if (!IsSharedDataPPSFolderExists())
            {
                // Users and accounts both exist, so only the missing shared folder is left to
                // configure.
                wizardConfigFileName = "SharedFolderWizardConfig.xml";
                runPPSWizard = true;
            }

            if (!string.IsNullOrEmpty(wizardConfigFileName))
            {
                // Answering No shuts the application down and halts startup; answering Yes
                // launches the wizard chosen above.
                var msgBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show("Your PPS8 configuration is incomplete. Do you wish to start the PPS8 configuration wizard?", "Incomplete Configuration", MessageBoxButton.YesNo, MessageBoxImage.Exclamation);
                if (msgBoxResult == MessageBoxResult.Yes)
                {
                    // The wait cursor is shown while the wizard process starts and is restored
                    // when the using block exits.
                    using (new WindowWaitCursor()) { 
                        try {
                            ExternalAppLauncher ppsWizard = new ExternalAppLauncher();
                            // The non-elevated launch is followed by an explicit shutdown, while
                            // the elevated launch leaves shutdown to the caller's handling of the
                            // false result.
                            if (!runPPSWizard)
                            {
                                ppsWizard.StartPPSWizard(wizardConfigFileName);
                                System.Windows.Application.Current?.Shutdown();
                            }
                            else
                            {
                                ppsWizard.StartElevatedPPSWizards(wizardConfigFileName);
                            }

                            // After a launch attempt that did not throw, startup stops either way;
                            // if the launch throws, the exception is logged and execution
                            // continues to the user check below.
                            return false;
                        } catch (Exception ex) {
                            s_Log.CriticalError(ex.Message);
                        }                            
                    }
                }
                else
                {
                    System.Windows.Application.Current?.Shutdown();
                    return false;
                }
            }

            // The user check runs even after a wizard prompt that failed to launch, and it
            // receives the users collection read at the top.
            if (!PerformUserCheck(users))
            {
                return false;
            }

            //SSO-1318 After the user check we have the current user. Bug was logged when accessing default path when user is not initialized like this
            var CurrentUser = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser;
            if (!PerformSharedDataDirCheck(CurrentUser))
            {
                return false;
            }

            // The tray helper is started only when it is not detected; a failed detection counts
            // as not running, so a start is attempted.
            if (!IsPPSTrayRunning())
            {
                StartPPSTray();
            }

            //SSO-1318 - Method to insert the missing Flt_Sum.txt file in the user account folder(ProgramData)
            CheckAfterAndInsertMissingFiles(accounts);

            // Returns at once; the upload runs on a pool thread and its result is not awaited.
            UploadUserTrayLog();

            // Reached only when every check passed or was skipped by configuration.
            return true;
        }

        /// <summary>
        /// Returns false only after a failed check whose message box returned OK, and in that case
        /// the application has already been asked to shut down.
        /// </summary>
        private bool PerformUserCheck(ICollection<IUser> CBUsers)
        {
            bool skipMandatoryStartupCheck;
            // TryParse leaves the flag false when the setting is absent or not a valid boolean, so
            // the check then runs normally.
            Boolean.TryParse(System.Configuration.ConfigurationManager.AppSettings["ShouldSkipMandatoryStartupCheck"], out skipMandatoryStartupCheck);
            if (skipMandatoryStartupCheck)
            {
                // Skip user check when configured
                return true;
            }

            // The settings layer does the actual check; this method only logs, shows the message
            // and decides whether to continue.
            var userCheckResult = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.PerformUserCheck(CBUsers);
            if (!userCheckResult.UserCheckSucceeded)
            {
                s_Log.DebugFormat("User check failed: {0}", userCheckResult.ErrorMessage);

                // The box text comes from a formatted message built from the full result, while
                // the log records only its raw ErrorMessage.
                var msgBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetUserCheckErrorMessage(userCheckResult), "User check failed", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                if (msgBoxResult == MessageBoxResult.OK)
                {
                    System.Windows.Application.Current?.Shutdown();
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Same flow as PerformUserCheck, driven by the same skip setting, but checking the shared
        /// data directory for the given user and showing the raw ErrorMessage.
        /// </summary>
        private bool PerformSharedDataDirCheck(IUser user)
        {
            bool skipMandatoryStartupCheck;
            Boolean.TryParse(System.Configuration.ConfigurationManager.AppSettings["ShouldSkipMandatoryStartupCheck"], out skipMandatoryStartupCheck);
            if (skipMandatoryStartupCheck)
            {
                // Skip user check when configured
                return true;
            }

            // The user passed in is the current user read after the user check, so it can be null
            // if that check was skipped.
            var userCheckResult = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.PerformSharedDataDirCheck(user);
            if (!userCheckResult.SharedDataDirCheckSucceeded)
            {
                s_Log.DebugFormat("User check failed: {0}", userCheckResult.ErrorMessage);

                var msgBoxResult = Xceed.Wpf.Toolkit.MessageBox.Show(userCheckResult.ErrorMessage, "User check failed", MessageBoxButton.OK, MessageBoxImage.Exclamation);
                if (msgBoxResult == MessageBoxResult.OK)
                {
                    System.Windows.Application.Current?.Shutdown();
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Any exception from the launcher is logged at debug level and reported as not running.
        /// </summary>
        private bool IsPPSTrayRunning()
        {
            try
            {
                ExternalAppLauncher ppsTray = new ExternalAppLauncher();
                return ppsTray.IsPPSTrayRunning();
            }
            catch (Exception ex)
            {
                s_Log.Debug("Error checking if PPS Tray is running", ex);
            }

            return false;
        }

        /// <summary>
        /// A failed start is logged at debug level only, so startup goes on without the tray
        /// helper.
        /// </summary>
        private void StartPPSTray()
        {
            try
            {
                ExternalAppLauncher ppsTray = new ExternalAppLauncher();
                ppsTray.StartPPSTray();
            }
            catch (Exception ex)
            {
                s_Log.Debug("Error starting PPS Tray", ex);
            }
        }

        /// <summary>
        /// Each module specification is registered under its own name, so many implementations of
        /// the same interface live side by side in the module container and are told apart by name.
        /// </summary>
        public override void InitializeModuleContainer()
        {
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(FlightPlanningModuleSpecification), "FlightPlanning");
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(UploadDocumentsModuleSpecification), "UploadDocuments");
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(FlightListModuleSpecification), "FlightList");

            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(DataEditorModuleSpecification), "DataEditor");
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(AcuKwikViewerModuleSpecification), "AcuKwik");
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(RouteEditorModuleSpecification), "Route Editor");
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(NavDatabaseViewerModuleSpecification), "Databases");
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(EtopsAreaModuleSpecification), "EtopsAreas");
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(FlightAgendaModuleSpecification), "Flight Agenda");
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(ICAOFplLiteModuleSpecification), "ICAOFplLiteModuleSpecification");
            // The next three names come from localized resource strings, so their registration
            // keys follow the resource values.
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(WPFModule.AirportInformation.ModuleSpecification), LocalizedText.ModuleName);
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(FlowInformationAndTracks.ModuleSpecification), FlowInformationAndTracks.Resources.TextResources.ModuleName);
            Infrastructure.ModuleContainer.Modules.RegisterType(typeof(IModuleSpecification), typeof(AircraftConfiguration.ModuleSpecification), AircraftConfiguration.Resources.TextResources.ModuleName);
        }

        /// <summary>
        /// The log path is set before the calculator type is registered, so any calculator resolved
        /// later finds it in place.
        /// </summary>
        private void LoadOverflightCostCalculator()
        {
            try
            {
                // The log file "ofc.log" goes into the folder returned by LogFileHelper.
                RouteCalculationManager.SetLogFilePath(Path.Combine(LogFileHelper.GetLogFilePath(), @"ofc.log"));
                // An InjectionConstructor with no arguments tells Unity to use the parameterless
                // constructor of OverflightCostCalculator.
                RouteCalculationManager.Calculators.RegisterType(typeof(IOverflightCostCalculator), typeof(OverflightCostCalculator), new InjectionConstructor());
            }
            catch (Exception ex)
            {
                // Failures are logged but not rethrown, so startup continues without a registered
                // calculator.
                s_Log.CriticalError("Unknown error while loading the Overflight Cost calculator", ex);
            }
        }

        /// <summary>
        /// Picks the fuel comparer kind from the "PDPFuelComparer" app setting. For example, when
        /// the setting is absent, empty or does not parse as a PDPFuelComparers member, Default is
        /// used.
        /// </summary>
        private void RegisterPDPFuelComparerFactory()
        {
            try
            {
                string appSettingValue = System.Configuration.ConfigurationManager.AppSettings["PDPFuelComparer"];

                var comparerType = PDPFuelComparers.Default;
                if (string.IsNullOrEmpty(appSettingValue) == false)
                {
                    try
                    {
                        // Enum.Parse is case-sensitive here and also accepts numeric strings; a
                        // name it rejects throws and is handled by the catch below.
                        comparerType = (PDPFuelComparers)Enum.Parse(typeof(PDPFuelComparers), appSettingValue);
                    }
                    catch (Exception ex)
                    {
                        // A bad value is logged at debug level, and comparerType keeps its Default
                        // value.
                        s_Log.Debug(string.Format("The specified PDP Fuel Comparer setting: {0} does not match an existing PDP Fuel comparer", appSettingValue), ex);
                    }
                }

                // Registered as a singleton, so every resolve of the factory interface shares one
                // instance built with the chosen comparer type, while the log appender gets a new
                // instance per resolve.
                Infrastructure.ServiceLocator.Services.RegisterSingleton<IPDPFuelComparerFactory, PDPFuelComparerFactory>(new InjectionConstructor(comparerType));
                Infrastructure.ServiceLocator.Services.RegisterType<ICalculationLogAppender, CalculationLogAppender>();
            }
            catch (Exception ex)
            {
                s_Log.CriticalError("Unknown error while registering the PDP Fuel comparer factory", ex);
            }
        }

        /// <summary>
        /// Container-controlled lifetime makes MainWindow and MainViewModel single instances within
        /// this container, so later resolves return the same window and view model.
        /// </summary>
        public override void InitializeUnityContainer()
        {
            Infrastructure.ServiceLocator.Services.RegisterType(typeof(MainWindow), new Unity.Lifetime.ContainerControlledLifetimeManager());
            Infrastructure.ServiceLocator.Services.RegisterType(typeof(MainViewModel), new Unity.Lifetime.ContainerControlledLifetimeManager());
            // MainViewModel.EditFlight resolves the flight planning module from this container: its specification.
            Infrastructure.ServiceLocator.Services.RegisterType<IModuleSpecification, FlightPlanningModuleSpecification>();

            // The resolved singleton window is given the singleton view model as its DataContext
            // and assigned to the base class's MainWindow.
            MainWindow = Infrastructure.ServiceLocator.Services.Resolve<MainWindow>();
            MainWindow.DataContext = Infrastructure.ServiceLocator.Services.Resolve<MainViewModel>();
        }

        /// <summary>
        /// IMPORTANT
        /// Do not pass in anything into RegisterWebConfigurationsService, when done, the WebConfigurationsService will not be able to search the correct directory for WebConfigurations.xml
        /// 
        /// All calls in here will be registered with the correct web configurations information with proper directory for WebConfigurations.xml
        /// </summary>
        public override void InitializeWebServiceFactories()
        {
            // Runway selection and runway retrieval factories each get a new specification built
            // from the same RunwaySelectionServiceEndpointAddress setting.
            WebServiceFactoryContainer.WebServiceFactories.RegisterType<IRunwaySelectionServiceFactory, RunwaySelectionServiceFactory>(new InjectionConstructor(CreateRunwaySelectionServiceWebServiceSpecification()));
            WebServiceFactoryContainer.WebServiceFactories.RegisterType<IRunwayRetrievalServiceFactory, RunwayRetrievalServiceFactory>(new InjectionConstructor(CreateRunwaySelectionServiceWebServiceSpecification()));
            // A missing endpoint setting makes the builder throw, and the exception leaves this
            // method, so the registrations after it are skipped.
            WebServiceFactoryContainer.WebServiceFactories.RegisterType<IRunwayAnalysisDataServiceFactory, ASWebServices.WebServiceFactory.RunwayAnalysisDataServiceFactory>(new InjectionConstructor(CreateRunwayAnalysisDataServiceWebServiceSpecification()));
            // These two registrations pass no constructor arguments, so Unity chooses the
            // constructor to use.
            WebServiceFactoryContainer.WebServiceFactories.RegisterType<IRiskAssessmentServiceFactory, RiskAssessmentServiceFactory>();
            WebServiceFactoryContainer.WebServiceFactories.RegisterType<IBorderIntersectionServiceFactory, BorderIntersectionServiceFactory>(new InjectionConstructor(CreateBorderIntersectionServiceWebServiceSpecification()));
            WebServiceFactoryContainer.WebServiceFactories.RegisterType<IAirportInformationServiceFactory, AirportInformationServiceFactory>();

            // The remaining services are registered through the facade, with no arguments passed
            // from here.
            WebServiceFactoryFacade.RegisterGenerateRouteService();
            WebServiceFactoryFacade.RegisterCrewBriefingUserService();
            WebServiceFactoryFacade.RegisterCustomerCodeService();
            WebServiceFactoryFacade.RegisterFlightPlanValidationService();
            WebServiceFactoryFacade.RegisterGoogleEarthFlightService();
            WebServiceFactoryFacade.RegisterRouteAssistanceService();
            WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService();
            WebServiceFactoryFacade.RegisterEnrouteTerrainAnalysisService();
            WebServiceFactoryFacade.RegisterControlPanelService();
            WebServiceFactoryFacade.RegisterCrewBriefingUploadedDocumentsService();
            WebServiceFactoryFacade.RegisterMelDataService();
            WebServiceFactoryFacade.RegisterFlightInfoPDFService();
            WebServiceFactoryFacade.RegisterRSChartsService();
            WebServiceFactoryFacade.RegisterPPSDocumentUploadService();
            WebServiceFactoryFacade.RegisterTokenService();
            WebServiceFactoryFacade.RegisterWebConfigurationsService();
            WebServiceFactoryFacade.RegisterLegacyScheduledFlightService();
            WebServiceFactoryFacade.RegisterScheduledFlightService();
            WebServiceFactoryFacade.RegisterAMEXSYService();
            WebServiceFactoryFacade.RegisterPPSToCrewBriefingService();
            WebServiceFactoryFacade.RegisterFlightRegistrationService();
            WebServiceFactoryFacade.RegisterRetrieveScheduledFlightService();
            WebServiceFactoryFacade.RegisterWXDataService();
            WebServiceFactoryFacade.RegisterErrorFeedbackService();
            WebServiceFactoryFacade.RegisterEROPSAltsSpecifierService();
        }

        protected override void InitializeDomainServiceLocators()
        {
            // Each locator is a static holder, and filling it here makes the helper available to
            // domain code that reads it later.
            FlightRouteHelperLocator.Helper = new FlightRouteHelper();
            FlightRouteControllerFactoryLocator.ControllerFactory = new FlightRouteControllerFactory();

            MainLogDataHelperLocator.MainLogDataHelper = new MainLogDataHelper();

            RadGridViewPersistenceHelperLocator.RadGridViewPersistenceHelper = new RadGridViewPersistenceHelper();

            // The validation manager gets a timeout of 10 minutes, converted to 600000
            // milliseconds and cast to int.
            NMValidationManagerLocator.ValidationManager = new NMValidationManager(new NMValidationCaller(), (int)TimeSpan.FromMinutes(10).TotalMilliseconds);

            // A single validator instance is passed to the performer below.
            PPSExeCalculationInputDataValidator ppsExeCalculationInputDataValidator = new PPSExeCalculationInputDataValidator();

            // The manager combines a prioritized queue, a consumer and a performer; it is stored
            // in the locator first and then started, so the locator holds it before any work
            // begins.
            PPSEXECalculationManagerLocator.PPSEXECalculationManager = new PPSEXECalculationManager(new PPSEXECalculationPrioritizedQueue(),
                                                                                                     new PPSEXECalculationConsumer(),
                                                                                                     new PPSEXECalculationPerformer(ppsExeCalculationInputDataValidator));
            PPSEXECalculationManagerLocator.PPSEXECalculationManager.Start();

            // The data helper is set after the manager has started.
            PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper = new PPSEXECalculationDataHelper();
        }

        /// <summary>
        /// Thin wrapper; any failure is caught and logged inside LoadOverflightCostCalculator.
        /// </summary>
        public override void InitializeOverflightCostCalculator()
        {
            LoadOverflightCostCalculator();
        }

        /// <summary>
        /// Thin wrapper; any failure is caught and logged inside RegisterPDPFuelComparerFactory.
        /// </summary>
        public override void InitializePDPFuelComparer()
        {
            RegisterPDPFuelComparerFactory();
        }

        /// <summary>
        /// Throws when the "RunwayAnalysisDataServiceEndpointAddress" setting is missing or empty;
        /// otherwise returns a specification with that URL, a new proxy specification and the
        /// shared IP timeout.
        /// </summary>
        private IWebServiceSpecification CreateRunwayAnalysisDataServiceWebServiceSpecification()
        {
            var RunwayAnalysisDataServiceAddr = System.Configuration.ConfigurationManager.AppSettings["RunwayAnalysisDataServiceEndpointAddress"];
            if (string.IsNullOrEmpty(RunwayAnalysisDataServiceAddr))
            {
                throw new Exception("The URL for the RunwayAnalysis DataService is missing");
            }

            return new WebServiceSpecification()
            {
                Url = RunwayAnalysisDataServiceAddr,
                WebServiceProxySpecification = CreateWebServiceProxySpecification(),
                TimeOut = PPS2CBSettings.IPTimeout
            };
        }

        /// <summary>
        /// Same pattern as the runway analysis builder, using the "AirportServiceEndpointAddress"
        /// setting.
        /// </summary>
        private IWebServiceSpecification CreateAirportInformationDataServiceWebServiceSpecification()
        {
            var AirportInformationDataServiceAddr = System.Configuration.ConfigurationManager.AppSettings["AirportServiceEndpointAddress"];
            if (string.IsNullOrEmpty(AirportInformationDataServiceAddr))
            {
                throw new Exception("The URL for the Airport Service is missing");
            }

            return new WebServiceSpecification()
            {
                Url = AirportInformationDataServiceAddr,
                WebServiceProxySpecification = CreateWebServiceProxySpecification(),
                TimeOut = PPS2CBSettings.IPTimeout
            };
        }

        /// <summary>
        /// Same pattern, using the "RunwaySelectionServiceEndpointAddress" setting; each call
        /// builds a new specification and a new proxy specification.
        /// </summary>
        private IWebServiceSpecification CreateRunwaySelectionServiceWebServiceSpecification()
        {
            var RunwaySelectionServiceAddr = System.Configuration.ConfigurationManager.AppSettings["RunwaySelectionServiceEndpointAddress"];
            if (string.IsNullOrEmpty(RunwaySelectionServiceAddr))
            {
                throw new Exception("The URL for the Runway Selection Service is missing");
            }

            return new WebServiceSpecification()
            {
                Url = RunwaySelectionServiceAddr,
                WebServiceProxySpecification = CreateWebServiceProxySpecification(),
                TimeOut = PPS2CBSettings.IPTimeout
            };
        }

        /// <summary>
        /// Same pattern, using the "BorderIntersectionServiceEndpointAddress" setting.
        /// </summary>
        private IWebServiceSpecification CreateBorderIntersectionServiceWebServiceSpecification()
        {
            var BorderIntersectionServiceAddr = System.Configuration.ConfigurationManager.AppSettings["BorderIntersectionServiceEndpointAddress"];
            if (string.IsNullOrEmpty(BorderIntersectionServiceAddr))
            {
                throw new Exception("The URL for the Border Intersection Service is missing");
            }

            return new WebServiceSpecification()
            {
                Url = BorderIntersectionServiceAddr,
                WebServiceProxySpecification = CreateWebServiceProxySpecification(),
                TimeOut = PPS2CBSettings.IPTimeout
            };
        }

        /// <summary>
        /// Each call builds a new proxy specification from the shared proxy settings: address and
        /// credentials through the initializer, and port, proxy mode, authentication and
        /// system-proxy use through setter methods.
        /// </summary>
        private WebServiceProxySpecification CreateWebServiceProxySpecification()
        {
            WebServiceProxySpecification webServiceProxySpecification = new WebServiceProxySpecification()
            {
                ProxyAddress = PPS2CBSettings.ProxyAddress,
                ProxyUser = PPS2CBSettings.ProxyUser,
                ProxyPassword = PPS2CBSettings.ProxyPassword,

            };
            webServiceProxySpecification.SetProxyPort(PPS2CBSettings.ProxyPort);
            webServiceProxySpecification.SetProxyMode(PPS2CBSettings.UseProxy);
            webServiceProxySpecification.SetUseProxyAuthentication(PPS2CBSettings.ProxyAuth);
            webServiceProxySpecification.SetUseSystemProxy(PPS2CBSettings.UseSystemProxy);

            return webServiceProxySpecification;
        }

        /// <summary>
        /// The service call runs on a thread-pool task, so startup does not wait for the network.
        /// </summary>
        private void UploadUserTrayLog()
        {
            System.Threading.Tasks.Task.Run(() =>
            {
                try
                {
                    // The using block disposes the service client after the call, even if
                    // SaveUserInfo throws.
                    using (PPSToCrewBriefingSrv PPSToCrewBriefing = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                    {
                        PPSToCrewBriefing.SaveUserInfo();
                    }
                }
                catch (Exception ex)
                {
                    // Any failure, including creating the service, is logged at info level and
                    // swallowed, so it never reaches startup.
                    s_Log.Info("Unable to save user info to tray log.", ex);
                }
            }
            );

        }

        #endregion
    }
}
