/*
 * Startup for the migration wizard. Application_Startup first initializes the MVVM Light
 * dispatcher helper and starts the application framework with the manager factory. It then sets up
 * file logging, registers the printer-settings reader, validator and migration handler in the
 * shared Unity container, and chooses the wizard XML path. That path is kept in a static field,
 * which MainWindow's constructor reads when it builds its view model.
 */
using System;
using System.Configuration;
using System.IO;
using System.Reflection;
using System.Windows;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ManagerFactory;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Utility.ASErrorHandling;
using GalaSoft.MvvmLight.Threading;
using PPS8SettingsMigrationTool;
using PPS8SettingsMigrationTool.Interfaces;
using PPS8SettingsMigrationTool.LegacyDataReader.PrinterSettings;
using PPS8SettingsMigrationTool.MigrationHandler.PrinterSettings;
using PPS8SettingsMigrationTool.Validator.PrinterSettings;
using Unity;

namespace UI.PPS8SettingsMigrationTool
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App
    {
        /// <summary>
        /// Wizard configuration path. It stays empty until Application_Startup assigns it.
        /// </summary>
        internal static string xmlConfigPath = "";
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            DispatcherHelper.Initialize();
            ASConfiguration.EApplication.StartApplication(MManagerFactory.Instance);
            InitLogging();
            RegisterMigrationHandlers();
            // The path is taken from the command line only when there is exactly one argument and
            // it ends in ".xml", for example "custom.xml". No arguments, two arguments, or
            // "custom.txt" all give "WizardConfiguration.xml". The suffix test is case-sensitive,
            // so "CUSTOM.XML" also falls back to the default.
            xmlConfigPath = (e.Args.Length == 1 && e.Args[0].EndsWith(".xml")) ? e.Args[0] : "WizardConfiguration.xml";
        }

        private static void InitLogging()
        {
            var logFilePath = GetLogFilePath();
            Assembly assembly = Assembly.GetExecutingAssembly();
            AssemblyName assemblyName = assembly.GetName();
            // The log file takes the executing assembly's simple name plus ".log" and sits inside
            // the folder from GetLogFilePath.
            string logFile = Path.Combine(logFilePath, string.Format("{0}.log", assemblyName.Name));
            // The level string is passed to UseFileLog exactly as read from the LoggingLevel
            // appSettings key.
            string logLevel = ConfigurationManager.AppSettings["LoggingLevel"];
            ASLogManager.Instance.UseFileLog(logFile, logLevel, "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline");
        }

        private static string GetLogFilePath()
        {
            var tempPath = Path.GetTempPath();
            // The folder lies under the current user's temp directory, and Path.Combine appends
            // the fixed relative path to it.
            var filePath = Path.Combine(tempPath, "SELNOTIX\\PPS8\\FlightPlanningSystem\\FlightPlanningSystem");
            return filePath;
        }

        private void RegisterMigrationHandlers()
        {
            // These go into the static container that PPS8SettingsMigrationManager exposes, so any
            // resolve of these interfaces from it yields these concrete types.
            PPS8SettingsMigrationManager.UnityContainer.RegisterType<ILegacyPrinterSettingsDataReader, LegacyPrinterSettingsDataReader>();
            PPS8SettingsMigrationManager.UnityContainer.RegisterType<IPrinterSettingsMigrationValidator, PrinterSettingsMigrationValidator>();
            PPS8SettingsMigrationManager.UnityContainer.RegisterType<IPrinterSettingsMigrationHandler, PrinterSettingsMigrationHandler>();
            // The migration's web writes take their bearer token from the token service.
            WebServiceFactoryFacade.RegisterTokenService();
        }
    }
}
