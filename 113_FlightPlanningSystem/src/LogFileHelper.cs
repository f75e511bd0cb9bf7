/*
 * Builds log directory paths from the LogFilePath setting. ResolveLogFilePathSetting expands
 * environment variables, puts the assembly name in place of %ApplicationName% and collapses
 * doubled backslashes. The result becomes an ASDirectory whose subfolder is the assembly name or
 * GroupDownloadService. GetLogFilePath falls back to a fixed path on any error.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;

using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;


namespace FlightPlanningSystem
{
    public class LogFileHelper
    {
        public static string GetLogFilePath()
        {
            AssemblyName name = Assembly.GetExecutingAssembly().GetName();
            try
            {
                // The assembly name is used both to fill %ApplicationName% and as the subfolder
                // name.
                ASDirectory dir = new ASDirectory(ResolveLogFilePathSetting(Properties.Settings.Default.LogFilePath), name.Name);
                return dir.Path;

            }
            catch (Exception ex)
            {
                ASLog log = ASLogManager.Instance.GetLogger(typeof(LogFileHelper));
                log.Warning("GetLogFilePath", ex);

                // The fallback is returned literally, with %temp% and %ApplicationName% left
                // unexpanded.
                return "%temp%" + "\\" + "SELNOTIX" + "\\" + "PPS8" + "\\" + "%ApplicationName%";
            }

        }

        /// <summary>
        /// Expands environment variables, replaces %ApplicationName% case-insensitively with the
        /// assembly name, then collapses double backslashes into single ones, keeping a leading
        /// network share prefix.
        /// </summary>
        private static string ResolveLogFilePathSetting(string logFilePathSetting)
        {
            string expandedSettting = Environment.ExpandEnvironmentVariables(logFilePathSetting);
            string pattern = @"\%ApplicationName\%";
            string replacement = GetApplicationName();

            string resolved = Regex.Replace(expandedSettting, pattern, replacement, RegexOptions.IgnoreCase);
            // Example: \\srv\\logs becomes \ plus \srv\logs, giving \\srv\logs, so the share
            // prefix keeps both slashes.
            if (resolved.StartsWith(@"\\"))
            {
                return @"\" + resolved.Substring(1).Replace(@"\\", @"\");
            }
            return resolved.Replace(@"\\", @"\");
        }

        private static string GetApplicationName()
        {
            return Assembly.GetExecutingAssembly().GetName().Name;
        }

        public static string GetGroupDownloadLogFilePath()
        {
            // Unlike GetLogFilePath this has no try/catch, so any error reaches the caller.
            ASDirectory dir = new ASDirectory(ResolveLogFilePathSetting(Properties.Settings.Default.LogFilePath), "GroupDownloadService");
            return dir.Path;
        }
    }
}
