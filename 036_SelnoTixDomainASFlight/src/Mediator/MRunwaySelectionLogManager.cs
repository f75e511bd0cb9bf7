/*
 * Appends free-text debug entries to a runway-selection log file through a single process-wide
 * instance. The first read of Instance builds that instance, and the log file path is resolved
 * once from app settings at that point. Each Debug call checks the enabled flag in app settings
 * again before writing. Writes are serialized by a lock. Write failures are sent to the general
 * logger instead of being thrown.
 */
using System;
using System.Configuration;
using System.IO;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public sealed class MRunwaySelectionLogManager
    {
        #region Fields

        /// <summary>
        /// Lazy&lt;T&gt; built with only a factory uses its thread-safe mode, so the constructor
        /// runs once even when threads race on first access.
        /// </summary>
        private static readonly Lazy<MRunwaySelectionLogManager> lazy =
        new Lazy<MRunwaySelectionLogManager>(() => new MRunwaySelectionLogManager());
        private FileInfo m_LogFile;
        private readonly static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MRunwaySelectionLogManager));
        /// <summary>
        /// There is only one instance, so this lock serializes every writer in the process.
        /// </summary>
        private object logWriter_LockObject = new object();
        #endregion

        #region Constructor and Initialize methods
        private MRunwaySelectionLogManager()
        {
            m_LogFile = GetLogFile();
        }
        #endregion

        #region Public methods
        public static MRunwaySelectionLogManager Instance => lazy.Value;
        public void Debug(string logMessage)
        {
            WriteToDebugLog(logMessage);
        }
        #endregion

        #region Private methods

        private void WriteToDebugLog(string logMessage)
        {
            if (!IsLoggingEnabled()) return;
            if (m_LogFile == null) return;
            try
            {
                lock (logWriter_LockObject)
                {
                    // File.AppendText creates the file if it is missing and appends otherwise. The
                    // file is opened and closed per entry, so no handle stays open between calls.
                    using (StreamWriter w = File.AppendText(m_LogFile.FullName))
                    {
                        w.Write("\r\nLog Entry : ");
                        // Each entry is a "Log Entry :" header followed by the long time and long
                        // date, then the message on its own line, then a dashed separator.
                        w.WriteLine("{0} {1}:", DateTime.Now.ToLongTimeString(), DateTime.Now.ToLongDateString());
                        w.WriteLine("{0}", logMessage);
                        w.WriteLine("-------------------------------");
                    }
                }
            }
            catch (Exception ex)
            {
                // Exceptions from opening or writing the file are logged and swallowed, so Debug
                // does not throw for file errors.
                s_Log.DebugFormat("An error occurred during write to log-file {0}:{1}{2}", m_LogFile.FullName, Environment.NewLine, ex.ToString());
            }
        }

        private static Boolean IsLoggingEnabled()
        {
            var value = ConfigurationManager.AppSettings["RunwaySelectionLogEnabled"];
            Boolean result = false;
            // A missing or empty setting disables logging. Boolean.TryParse accepts "true" in any
            // letter case, and any unparseable value leaves result false, which also disables
            // logging.
            if (String.IsNullOrEmpty(value)) return false;
            Boolean parseSucceed = Boolean.TryParse(value, out result);
            return result;
        }
        private static FileInfo GetLogFile()
        {
            var path = ConfigurationManager.AppSettings["RunwaySelectionLogPath"];
            // When no path is configured, the log goes in a fixed subfolder of the current user's
            // temp directory, created on demand.
            var tempDefaultFolderPath = Path.Combine(Path.GetTempPath(), @"FlightOps\PPS8\RunwaySelection");
            var tempfileName = "RunwaySelectionReport.log";
            tempfileName = Path.Combine(tempfileName, "");
            if (String.IsNullOrEmpty(path))
            {
                if (!Directory.Exists(tempDefaultFolderPath))
                {
                    Directory.CreateDirectory(tempDefaultFolderPath);
                }
                return new FileInfo(Path.Combine(tempDefaultFolderPath, tempfileName));
            }
            // An existing file at the configured path is used as is. Otherwise the path is treated
            // as a folder, so "D:\Logs" yields "D:\Logs\RunwaySelectionReport.log".
            if (File.Exists(path))
            {
                return new FileInfo(path);
            }
            else if (!Directory.Exists(path))
            {
                try
                {
                    Directory.CreateDirectory(path);
                }
                catch (Exception ex)
                {
                    // A failed folder creation is only logged, and the FileInfo below is still
                    // returned. Later writes to it then fail and are caught in WriteToDebugLog.
                    s_Log.DebugFormat("An error occurred during creation of Directory for RunwaySelectionLog: {0}{1}", Environment.NewLine, ex);
                }
            }
            return new FileInfo(Path.Combine(path, tempfileName));
        }

        #endregion
    }
}
