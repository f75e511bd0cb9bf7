using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.MelneVo;
using SelnoTix.Utility.ASErrorHandling;
using ASConfiguration;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.WebServiceFactory;
using GalaSoft.MvvmLight.Threading;
using ConfigurationUtilities;
using FlightPlanningSystem.Properties;
using System;
using System.Configuration;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Windows;
using System.Threading.Tasks;
using SelnoTix.FlightPlanningSystem.IPC;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using SelnoTix.Foundation.ASWebServices;
using System.Windows.Threading;
using Unity;
using WebServiceFactory = SelnoTix.Foundation.ASWebServices.WebServiceFactory;

namespace FlightPlanningSystem
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// A new identifier per run links the "Startup" time sequence begun in the static
        /// constructor to the one stopped in Application_Startup.
        /// </summary>
        private static readonly Guid TelemetryIdentifier = Guid.NewGuid();
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(App));
        private bool m_isShowing = false;
        private bool m_gotMutex = false;
        const int SW_RESTORE = 9;
        Process otherProcess;

        [DllImport("user32.dll", EntryPoint = "ShowWindow")]
        private static extern int ShowWindow(IntPtr hWnd, int nCmdShow);

        [DllImport("user32.dll", EntryPoint = "SetForegroundWindow")]
        private static extern int SetForegroundWindow(IntPtr hWnd);

        /// <summary>
        /// A named mutex shared between processes. The first instance holds it for its lifetime so
        /// later launches can detect it.
        /// </summary>
        private static Mutex applicationMutex;

        /// <summary>
        /// Unobserved task exceptions are treated as fatal: they are logged and tracked, the crash
        /// box is shown, and the app shuts down.
        /// </summary>
        private void TaskScheduler_UnhandledException(object sender, UnobservedTaskExceptionEventArgs e)
        {
            LogException("TaskScheduler", e.Exception);
            // DON'T touch! Most of the unhandled exceptions are native and cannot be localized properly.
            showCrashBox();

            Dispatcher.BeginInvoke(new Action(() => Shutdown()));
        }
        private void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            var exception = (Exception)e.ExceptionObject;
            LogException(nameof(AppDomain.CurrentDomain), exception);

            // DON'T touch! Most of the unhandled exceptions are native and cannot be localized properly.
            showCrashBox();

            Shutdown();
        }

        /// <summary>
        /// Telemetry failures are logged and swallowed so that reporting a crash can never throw
        /// from inside a crash handler.
        /// </summary>
        private static void TrackException(Exception ex)
        {
            try
            {
                var telemetryService = WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<ITelemetryServiceFactory>().GetTelemetryService();
                if (telemetryService != null)
                {
                    telemetryService.TrackException(EApplication.GenericInstance.ApplicationSettings.CurrentUser, ex);
                    telemetryService.Flush();
                }
            }
            catch (Exception telemetryEx)
            {
                ASLogManager
                    .Instance
                    .GetLogger(typeof(App))
                    .FatalError("Failed to report Telemetry.", telemetryEx);
            }
        }
        private void Current_DispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
            // Marks the exception as handled so WPF does not terminate the process before it is
            // logged. Known exceptions are then ignored and the app keeps running.
            e.Handled = true;

            LogException("Dispatcher", e.Exception);

            if (!IsKnownException(e.Exception))
            {
                // DON'T touch! Most of the unhandled exceptions are native and cannot be localized properly.
                showCrashBox();

                Shutdown();
            }
        }
        private static void LogException(string source, Exception ex)
        {
            // Buffers are flushed before telemetry is attempted so the log entry survives even if
            // the process dies during reporting.
            s_Log.FatalError($"Fatal unrecoverable error occurred. Caught by {source}", ex);
            ASLogManager.Instance.FlushBuffers();
            TrackException(ex);
        }

        /// <summary>
        /// Whitelist of exceptions that the dispatcher handler swallows. TargetInvocationException
        /// is unwrapped recursively, so a known inner exception counts as known.
        /// </summary>
        private bool IsKnownException(Exception ex)
        {
            if (ex == null)
            {
                return false;
            }

            // Applies only when the stack trace passes through the shell window chrome worker. Any
            // other OverflowException stays fatal.
            if (ex is OverflowException && ex.StackTrace.Contains("Microsoft.Windows.Shell.WindowChromeWorker"))
            {
                return true;
            }

            if(ex is COMException comEx && comEx.ErrorCode == -2147221040)
            {
                // This error code is OLE_E_UNAVAILABLE: Happens in Copy, paste from excel when photoshop is installed
                return true;
            }

            if (ex is System.Reflection.TargetInvocationException tie)
            {
                if (IsKnownException(tie.InnerException))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Several handlers may fire for one crash. The flag makes sure the message box is shown at
        /// most once per process.
        /// </summary>
        void showCrashBox()
        {
            try
            {
                if (!m_isShowing)
                {
                    m_isShowing = true;
                    System.Windows.MessageBox.Show("An unrecoverable exception occurred in SelnoTix Flight Planning System." + Environment.NewLine + "The application will now exit. For troubleshooting details, please refer to the log file.", "Unhandled exception occurred", MessageBoxButton.OK, MessageBoxImage.Hand);
                }
            }
            catch (Exception)
            {
                // In case of disaster surpress any exception that may occur while displaying
                // exception message
            }
        }

        /// <summary>
        /// Runs before any App instance exists. Any failure here is only shown in a message box, so
        /// startup goes on with whatever got initialized.
        /// </summary>
        static App()
        {
            try
            {
                SelnoTix.Foundation.ConfigurationsFoundation.FSettingsController.Disable54Redirect = true;

                //DO NOT move or remove. This has to be called before InitLogging()
                ASConfiguration.EApplication.StartApplication(FlightPlanningSystemManagerFactory.Instance);
                SelnoTix.Legacy.Connectivity.Network.IsConnected = System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable();

                //Do this as fast as possible. If something wrong means PPS will stop.
                ConfigurationHelper.ConfigInitialize();

                // Set the current assembly object for use within SelnoTix_Utility
                MelneVoLocator.Helper = new MelneVo();

                // Registers the telemetry factory, so it must run before CheckUserConfig and the
                // telemetry resolve below.
                InitLogging();

                CheckUserConfig();

                var telemetryService = WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<ITelemetryServiceFactory>().GetTelemetryService();
                if (telemetryService != null)
                {
                    telemetryService.StartTimeSequence(TelemetryIdentifier, "Startup", EApplication.GenericInstance.ApplicationSettings.CurrentUser);
                    telemetryService.TrackTimeSequence(TelemetryIdentifier, "Begin", EApplication.GenericInstance.ApplicationSettings.CurrentUser, DateTime.Now);
                }

                DispatcherHelper.Initialize();

                try
                {
                    ///Set a mutex which is used to check if PPS is running other instance.
                    ///Actually, it is used to terminate FPS initiated via overflight/cost processes.
                    applicationMutex = new Mutex(false, "FlightPlanningApplicationMutex");

                }
                catch (Exception ex)
                {
                    s_Log.Warning($"Failed to initialize app mutex", ex);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// A 50 ms wait that succeeds means this process now owns the mutex and is the first
        /// instance. A timeout means another instance holds it. A missing mutex or an error counts
        /// as "not running" so startup is never blocked.
        /// </summary>
        static bool isOtherApplicationInstanceRunning()
        {
            try
            {
                if (applicationMutex == null)
                {
                    return false;
                }

                //The below if statement would return true, if we are the application which is successfuly entering
                //the mutex, and returns false, when we dont enter the mutex.

                //Sometimes, when FPS crashes it leaved the mutex undisposed and thus the second FPS
                //gets stuck in this if.
                if (applicationMutex.WaitOne(TimeSpan.FromMilliseconds(50)))
                {
                    //Worked so lets return false (as another instance is not running).
                    return false;
                }

                //Mutex was not entered. This is the only point 
                return true;
            }
            catch (Exception ex)
            {
                s_Log.Warning($"Error while checking for another application instance", ex);
                return false;
            }
        }

        private static void InitLogging()
        {
            var logsLocation = LogFileHelper.GetLogFilePath();

            var assemblyName = Assembly.GetExecutingAssembly().GetName();
            var assemblyVersion = MelneVoLocator.Helper.Version;

            // Initialize the log manager. Sets files and pattern for logging.
            var logFilename = Path.Combine(logsLocation, $"{assemblyName.Name}.log");
            var loggingLevel = ConfigurationManager.AppSettings["LoggingLevel"];
            var pattern = "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline";

            ASLogManager.Instance.UseFileLog(logFilename, loggingLevel, pattern);

            var logger = ASLogManager.Instance.GetLogger(typeof(App));
            logger.Info($"{assemblyName.Name} v. {assemblyVersion} starting up!");

            // Throws if the TelemetryServiceKey setting is empty, which lands in the catch of the
            // static constructor and skips everything after it.
            WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.RegisterInstance<ITelemetryServiceFactory>(new TelemetryServiceFactory(CreateTelemetryServiceSpecification()));
        }

        private static string CreateTelemetryServiceSpecification()
        {
            var telemetryServiceKey = ConfigurationManager.AppSettings["TelemetryServiceKey"];
            if (string.IsNullOrEmpty(telemetryServiceKey))
            {
                throw new Exception("The URL for the Telemtry Service is missing");
            }

            return telemetryServiceKey;
        }

        /// <summary>
        /// If user settings cannot be loaded, the user is told, the corrupt file named by the inner
        /// exception is deleted, and settings are reloaded with defaults.
        /// </summary>
        private static void CheckUserConfig()
        {
            try
            {
                FlightPlanningSystem.Properties.Settings.Default.Reload();
            }
            catch (ConfigurationErrorsException ex)
            {
                // Assumes the inner exception is also a ConfigurationErrorsException that carries
                // the file name. Any other inner exception makes this cast throw.
                var fileName = ((System.Configuration.ConfigurationErrorsException)ex.InnerException).Filename;
                var messageBoxResult = MessageBox.Show
                    ("PPS8 has detected that your user settings file has become corrupted. This may be due to a crash or improper exiting of the program. PPS8 must reset your user settings in order to continue.", "Corrupt user settings",
                        MessageBoxButton.OK, MessageBoxImage.Hand);
                if (messageBoxResult == MessageBoxResult.OK)
                {
                    System.IO.File.Delete(fileName);
                    FlightPlanningSystem.Properties.Settings.Default.Reload();
                }
                else
                {
                    // Reached only if the box returns something other than OK. The box shows only
                    // an OK button.
                    System.Diagnostics.Process.GetCurrentProcess().Kill();
                }
            }
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            // Must run before the instance check because forwarding the flight to the running
            // instance reads the stored path.
            SetDraftFlightOpenPath();

            if (isOtherApplicationInstanceRunning())
            {
                // Find the other process that contains the main window
                var curProcess = Process.GetCurrentProcess();
                // Only processes started from the same executable path that already have a main
                // window are picked, so a second instance still starting up is never chosen.
                var appProcs = Process.GetProcessesByName(curProcess.ProcessName)
                      .Where(p => GetMainModuleFileName(p) == curProcess.MainModule.FileName
                      && p.MainWindowHandle != IntPtr.Zero
                      && !(p.Id == curProcess.Id));

                var otherInstanceProcess = appProcs.FirstOrDefault();
                if (otherInstanceProcess != null)
                {
                    otherProcess = otherInstanceProcess;
                }

                if (e.Args.Count() > 0 || Properties.Contains("DraftFlightOpenPath"))
                {
                    OpenDraftFlightInMainInstance();
                }
                // The second instance exits here. OnExit then brings otherProcess to the front,
                // because m_gotMutex stays false.
                Application.Current.Shutdown();
                return;
            }
            //Got past the mutex -> We are the application that is starting, and not another FPS.
            m_gotMutex = true;

            //For some FPS crashes, we dont need to generate a report, often they are handled internally. This is for release mode, not debug
            if (!Debugger.IsAttached)
            {
                DispatcherUnhandledException += Current_DispatcherUnhandledException;

                AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);

                System.Threading.Tasks.TaskScheduler.UnobservedTaskException += TaskScheduler_UnhandledException;
            }

            base.OnStartup(e);
        }

        private static string GetMainModuleFileName(Process process)
        {
            try
            {
                return process.MainModule.FileName;
            }
            catch (Exception)
            {
                return null;
            }
        }

        private void ExitApplication()
        {
            // Setting otherProcess to this process makes OnExit restore this process's own window
            // if the mutex was not acquired.
            otherProcess = Process.GetCurrentProcess();
            this.Shutdown();
        }

        /// <summary>
        /// Open the Draft Flight in the main FPS Instance
        /// </summary>
        private void OpenDraftFlightInMainInstance()
        {
            // The path is forwarded over IPC so the running instance opens it. A failure is logged
            // and shown, and this instance still exits.
            if (this.Properties.Contains("DraftFlightOpenPath"))
            {
                var flightPath = this.Properties["DraftFlightOpenPath"].ToString();

                if (!string.IsNullOrWhiteSpace(flightPath))
                {
                    try
                    {
                        using (PPS8IPCClient ipcClient = new PPS8IPCClient())
                            ipcClient.OpenDraftFlightFromFile(flightPath);
                    }
                    catch (Exception ex)
                    {
                        var msg = $"Unable to open: {flightPath}.";
                        s_Log.CriticalError(msg, ex);
                        MessageBox.Show(msg, "Unable to Open Draft Flight", MessageBoxButton.OK, MessageBoxImage.Error);
                    }
                }
            }
        }


        /// <summary>
        /// This is required as when we try to get this value via the Appliction instance on the SPLASH Screen it does not always have the commandline arguments and we get Empty string.
        /// 
        /// It always has commandline args when called in this way. 
        /// </summary>
        private void SetDraftFlightOpenPath()
        {
            try
            {
                // ApplicationDeployment.IsNetworkDeployed  http://stackoverflow.com/questions/900435/is-there-a-way-to-determine-if-the-clickonce-app-was-started-by-clicking-the-sho
                if (AppDomain.CurrentDomain.SetupInformation.ActivationArguments != null &&
                   AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData != null &&
                   AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData.Length > 0)
                {
                    // When businesslc hands control to FPS it may append parameters after its own
                    var applicationUri = AppDomain.CurrentDomain.SetupInformation.ActivationArguments.ActivationData.SingleOrDefault(e => e.EndsWith(".fplx"));

                    if (!string.IsNullOrWhiteSpace(applicationUri))
                    {
                        // Previously we used ToString as of 3.1 we use LocalPath so that developers dont need to be on VPN.
                        var flightPath = new Uri(applicationUri);
                        Properties["DraftFlightOpenPath"] = flightPath.LocalPath;
                    }
                }
                else
                {
                    // Return from debugging the how clickonce click
                    string[] args = Environment.GetCommandLineArgs();
                    var fullPath = args.SingleOrDefault(e => e.EndsWith(".fplx"));
                    // Any argument that contains "shutdown" sets the flag. If two arguments match,
                    // SingleOrDefault throws and neither property is set.
                    var shutDown = args.SingleOrDefault(e => e.Contains("shutdown"));

                    if (!string.IsNullOrWhiteSpace(fullPath))
                    {
                        Properties["DraftFlightOpenPath"] = fullPath;
                    }

                    if (!string.IsNullOrWhiteSpace(shutDown))
                    {
                        Properties["DraftFlightShutdown"] = "True";
                    }
                }
            }
            catch (Exception ex)
            {
                s_Log.Warning("Unable to read Draft Flight.", ex);
            }
        }

        private void ShowMessageBoxDouble(string text, string caption)
        {
            // For some reason the MessageBox has to be shown TWICE, and not with the keyword 'using',
            // or else it will not have messagebox style to fit the Windows 7, 8 or Vista theme.
            MessageBox.Show(text, caption);
            MessageBox.Show(text, caption);
        }


        private bool checkIfUsersExistInRegistry()
        {
            bool retVal = false;

            try
            {
                int retValSThree = EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers().Count();
                retVal = (retValSThree > 0);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(App)).Debug(string.Format("Error checking users in registry /r/n {0}", ex.ToString()));
            }

            return retVal;
        }


        private bool checkIfAccountsExistInRegistry()
        {
            bool retVal = false;

            try
            {
                int retValSThree = EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts().Count();
                retVal = (retValSThree > 0);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(App)).Debug(string.Format("Error checking accounts in registry /r/n {0}", ex.ToString()));
            }

            return retVal;
        }

        private bool checkIfSharedDirExists()
        {
            bool retVal = false;

            try
            {
                retVal = EApplication.GenericInstance.ApplicationSettings.SharedDataPath.Exists;
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(App)).Debug(string.Format("Error checking if Shared Dir exists /r/n {0}", ex.ToString()));
            }

            return retVal;
        }

        private bool CheckCurrentUserIsSet()
        {
            // Returns false if there is no account, or if the first account has no users.
            // Otherwise it fills in a missing current user with the first user of the first
            // account.
            bool retVal = true;

            if (EApplication.GenericInstance.ApplicationSettings.CurrentUser == null)
            {
                var accounts = EApplication.GenericInstance.ApplicationSettings.GetInstalledAccounts();
                if (accounts.Count == 0)
                {
                    return false;
                }

                var users = EApplication.GenericInstance.ApplicationSettings.GetInstalledUsers(accounts.First());
                if (users.Count == 0)
                {
                    return false;
                }

                // We can safely assume there is only one user account
                EApplication.GenericInstance.ApplicationSettings.CurrentUser = users.First();
            }

            return retVal;
        }

        private bool checkIfCurrentUserAccountSharedDirExists()
        {
            bool retVal = false;
            try
            {
                var currentUser = EApplication.GenericInstance.ApplicationSettings.CurrentUser;
                if (currentUser == null)
                {
                    ASLogManager.Instance.GetLogger(typeof(App)).Debug("CurrentUser is null");
                    return retVal;
                }

                var currentAccount = currentUser.CurrentAccount;
                if (currentAccount == null)
                {
                    ASLogManager.Instance.GetLogger(typeof(App)).Debug("CurrentUser.CurrentAccount is null");
                    return retVal;
                }

                retVal = EApplication.GenericInstance.ApplicationSettings.GetSharedDataDir(currentAccount).Exists;
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(App)).Debug(string.Format("Error checking if CurrentUser.CurrentAccount Shared Dir exists /r/n {0}", ex.ToString()));
            }

            return retVal;
        }

        protected override void OnExit(ExitEventArgs e)
        {
            try
            {
                // Settings are saved and telemetry flushed after the base exit. The mutex work in
                // finally still runs if either throws.
                base.OnExit(e);
                FlightPlanningSystem.Properties.Settings.Default.Save();

                var telemetryService = WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<ITelemetryServiceFactory>().GetTelemetryService();
                // GetTelemetryService may return null, as at the other call sites.
                telemetryService?.Flush();
            }
            finally
            {
                // Check the mutex which we set earlier
                if (m_gotMutex && applicationMutex != null)
                {
                    // Releasing must happen on the same thread that acquired the mutex in
                    // OnStartup, otherwise it throws.
                    applicationMutex.ReleaseMutex();
                }
                else
                {
                    // Then we are either second PPS or the mutex doesn't exist, in which case bring the parent PPS to front.
                    if (otherProcess != null)
                    {
                        IntPtr handle = otherProcess.MainWindowHandle;
                        // Restores a minimized window before bringing it to the front so it
                        // actually becomes visible.
                        ShowWindow(handle, SW_RESTORE);
                        SetForegroundWindow(handle);
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(App)).CriticalError("Couldn't retrieve application mutex or find current instance of FPS");
                    }
                }
            }
        }

        private void Application_Startup(object sender, StartupEventArgs e)
        {
            SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);

            // Native SQL Server types libraries are loaded from the application folder before any
            // window is created that may use them.
            SqlServerTypesIntegration.SqlServerTypes.Loader.LoadNativeAssemblies(AppDomain.CurrentDomain.BaseDirectory);

            if (Application.Current != null)
            {
                var window = new Bootstrapper().MainWindow;

                if (window != null)
                {
                    GC.KeepAlive(window);
                    if (window != null)
                    {
                        window.WindowState = WindowState.Maximized;
                        window.Show();
                    }
                }

                try
                {
                    var telemetryService = WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<ITelemetryServiceFactory>().GetTelemetryService();
                    if (telemetryService != null)
                    {
                        telemetryService.TrackTimeSequence(TelemetryIdentifier, "Application_Startup", EApplication.GenericInstance.ApplicationSettings.CurrentUser, DateTime.Now);
                        // Closes the startup time sequence begun in the static constructor,
                        // measuring from process start to the main window being shown.
                        telemetryService.StopTimeSequence(TelemetryIdentifier);
                    }

                }
                catch (Exception ex)
                {
                    ASLogManager
                        .Instance
                        .GetLogger(typeof(App))
                        .Warning("Application_Startup Telemetry Failed", ex);
                }
            }
        }
    }
}
