/*
 * Starts the WPF application only when no other process with the same name is running in the
 * current user session. If one is, it brings that process's main window to the front and exits.
 * Otherwise it sets up file logging under the user's local application data folder and registers
 * the token and web configuration services. It then initializes and runs the App.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using SelnoTix.Utility.ASErrorHandling;

namespace PPS8UserManager
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App
    {
        #region External dll imports

        [DllImport("User32.dll")]
        private static extern bool IsIconic(IntPtr hWnd);

        [DllImport("user32.dll")]
        private static extern bool ShowWindowAsync(IntPtr hWnd, int nCmdShow);

        [DllImport("user32.dll")]
        private static extern bool SetForegroundWindow(IntPtr hWnd);

        private const int SW_RESTORE = 9;

        #endregion

        [STAThread]
        public static void Main()
        {
            // The check runs first, so a second instance exits before it touches the log file or
            // registers any services.
            if (AppInstanceExists())
                return;

            var logfileFolder =
                @"Temp\SelnoTix\PPS8\SettingsManager\Settingsmanager.log";
            // The relative path is combined with the per-user local application data folder, so
            // each user gets their own log.
            var logFilepath =
                System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                    logfileFolder);
            ASLogManager.Instance.UseFileLog(logFilepath, "All",
                "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline");

            SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterTokenService();
            SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterWebConfigurationsService();

            App app = new App();
            app.InitializeComponent();
            app.Run();
        }

        private static bool AppInstanceExists()
        {
            var currentProcess = System.Diagnostics.Process.GetCurrentProcess();
            // Filtering by SessionId stops instances run by other logged-on users from blocking
            // this one.
            var processes = System.Diagnostics.Process.GetProcessesByName(currentProcess.ProcessName)
                .Where(p => p.SessionId == currentProcess.SessionId).ToArray();
            // Only this process is running under the name in this session, so no other instance exists.
            if (processes.Count() <= 1)
                return false;
            
            foreach (var process in processes)
            {
                // Skips the current process. Only the first other match is activated, then the
                // loop stops.
                if (process.Id != currentProcess.Id)
                {
                    var hWnd = process.MainWindowHandle;
                    // A minimized window is restored before it is brought to the foreground.
                    if (IsIconic(hWnd)) ShowWindowAsync(hWnd, SW_RESTORE);
                    SetForegroundWindow(hWnd);
                    break;
                }
            }
            return true;
        }
    }
}
