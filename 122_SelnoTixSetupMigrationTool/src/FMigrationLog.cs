/*
 * Wraps an ASLog as the tool's log file and puts "- " in front of each message once per nesting
 * level set through AddSublevel. The constructor can delete the old file before sending file
 * logging to it. A failure to delete is written to the log once file logging is set up. The class
 * also keeps a list of file names recorded through AddNewFile, which IsNewFile checks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Setup.MigrationTool
{
    public class FMigrationLog: IDisposable
    {
        ASLog m_log; 
        int m_sublevel;
        List<string> m_newFiles;
        /// <summary>
        /// Each line holds the date and time, the level padded to five characters, the thread and
        /// the message.
        /// </summary>
        const string FILE_LOG_PATTERN = "%date{dd-MM-yy HH:mm:ss} %-5level [%thread] - %message%newline";

        public FMigrationLog(string filename, bool replace)
        {
            String initExceptionText = "";
            SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration.ASLogConfiguration logConfig = new SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration.ASLogConfiguration();
            m_log = ASLogManager.Instance.CreateLog(this.GetType(), logConfig);
            if (replace && File.Exists(filename))
            {
                try
                {
                    File.Delete(filename);
                }
                catch (Exception ex)
                {
                    // A failed delete does not stop construction. The message is kept until file
                    // logging is set up, so it can be written to the new log.
                    initExceptionText = ex.Message;
                }
            }
            ASLogManager.Instance.UseFileLog(filename, "All", FILE_LOG_PATTERN);
            m_newFiles = new List<string>();
            if (initExceptionText != "")
            {
                this.AddError(initExceptionText);
            }
        }

        public void AddError(string text)
        {
            m_log.CriticalError(this.getIndentText() + text);
        }

        public void AddIgnoredError(string text)
        {
            m_log.Warning(this.getIndentText() + "Intentionally ignored error: " + text);
        }

        public void AddInfo(string text)
        {
            m_log.Info(this.getIndentText() + text);
        }

        public void AddCompleted(string text)
        {
            // Writes at Info level, the same as AddInfo.
            m_log.Info(this.getIndentText() + text);
        }

        #region IDisposable implementation
        public void Dispose()
        {
        }
        #endregion

        internal void AddSublevel(int adjustLevel)
        {
            // adjustLevel may be negative to step back out. A total of zero or less gives no
            // indent, because the loop then runs zero times.
            m_sublevel += adjustLevel;
        }

        private string getIndentText()
        {
            StringBuilder indentString = new StringBuilder();
            for (int level = 0; level < m_sublevel; level++)
                indentString.Append("- ");
            return indentString.ToString();
        }

        public void AddNewFile(string filename)
        {
            m_newFiles.Add(filename);
        }

        public bool IsNewFile(string filename)
        {
            // Matching is exact and case-sensitive, so a path must be given in the same form it
            // was added in.
            return m_newFiles.Contains(filename);
        }
    }
}
