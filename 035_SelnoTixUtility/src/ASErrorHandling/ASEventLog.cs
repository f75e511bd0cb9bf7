/*
 * Writes messages to the Windows event log under the source name given at construction. Debug
 * writes Information entries, and Error and Warning write their own entry types. The Format
 * variants run string.Format first, so a malformed format string throws before anything is
 * written.
 */
using System.Diagnostics;

namespace SelnoTix.Utility.ASErrorHandling
{
	public class ASEventLog
	{
		private readonly EventLog log;
		public ASEventLog(string source)
		{
			log = new EventLog { Source = source };
		}


		/// <summary>
		/// No level filtering is done here, so every call writes an entry.
		/// </summary>
		public void Debug(string message)
		{
			log.WriteEntry(message, EventLogEntryType.Information);
		}

		public void DebugFormat(string message, params object[] parameters)
		{
			string logEntry = string.Format(message, parameters);
			this.Debug(logEntry);
		}

		public void Error(string message)
		{
			log.WriteEntry(message, EventLogEntryType.Error);
		}

		public void ErrorFormat(string message, params object[] parameters)
		{
			string logEntry = string.Format(message, parameters);
			this.Error(logEntry);
		}

		public void Warning(string message)
		{
			log.WriteEntry(message, EventLogEntryType.Warning);
		}

		public void WarningFormat(string message, params object[] parameters)
		{
			string logEntry = string.Format(message, parameters);
			this.Warning(logEntry);
		}
	}
}
