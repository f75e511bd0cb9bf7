/*
 * Wraps a log4net ILog. Which levels are enabled is read once at construction, so each call
 * afterwards only checks a cached bool. Log(severity, ...) dispatches to the per-level methods.
 * The Format variants build the string before the level check, so formatting cost and
 * FormatException happen even when that level is off. GetTimer hands out an ASTimer that reports
 * through this logger at Debug level.
 */
using System;
using SelnoTix.Utility.ASErrorHandling.Log;
using log4net;

namespace SelnoTix.Utility.ASErrorHandling
{

	public class ASLog : IASLog
	{
		private ILog log;

		/// <summary>
		/// These are snapshots. If log4net levels change later, the flags do not follow.
		/// ASLogManager caches one ASLog per type name, so a snapshot lasts as long as the manager
		/// does.
		/// </summary>
		internal bool isDebugEnabled { get; private set; }

		internal bool isErrorEnabled { get; private set; }

		internal bool isWarningEnabled { get; private set; }

		internal bool isInfoEnabled { get; private set; }

		internal bool isFatalEnabled { get; private set; }

		public ASLog(ILog log)
		{
			this.log = log;

			// Using 'is...Enabled' caches level requirements, making this a performance improvement (from 'log.IsDebugEnabled')
			isDebugEnabled = log.IsDebugEnabled;
			isErrorEnabled = log.IsErrorEnabled;
			isWarningEnabled = log.IsWarnEnabled;
			isInfoEnabled = log.IsInfoEnabled;
			isFatalEnabled = log.IsFatalEnabled;
		}

		/// <summary>
		/// Error and Fatal both go to CriticalError. A Fatal message sent through here is therefore
		/// written at log4net Error level and is gated by isErrorEnabled. Values not listed are
		/// dropped.
		/// </summary>
		public void Log(SeverityLevel severity, string message)
		{
			switch (severity)
			{
				case SeverityLevel.Debug:
					Debug(message);
					break;
				case SeverityLevel.Information:
					Info(message);
					break;
				case SeverityLevel.Warning:
					Warning(message);
					break;
				case SeverityLevel.Error:
					CriticalError(message);
					break;
				case SeverityLevel.Fatal:
					CriticalError(message);
					break;
			}
		}

		public void Debug(string message)
		{
			if (isDebugEnabled)
			{
				log.Debug(message);
			}
		}

		/// <summary>
		/// With debug off, string.Format still runs before Debug discards the result.
		/// </summary>
		public void DebugFormat(string message, params object[] parameters)
		{
			string logEntry = string.Format(message, parameters);
			this.Debug(logEntry);
		}

		public void Debug(object message, Exception exception)
		{
			if (isDebugEnabled)
			{
				log.Debug(message, exception);
			}
		}


		public void Info(string message)
		{
			if (isInfoEnabled)
			{
				log.Info(message);
			}
		}

		public void InfoFormat(string message, params object[] parameters)
		{
			string logEntry = string.Format(message, parameters);
			this.Info(logEntry);
		}

		public void Info(string message, Exception exception)
		{
			if (isInfoEnabled)
			{
				log.Info(message, exception);
			}
		}


		/// <summary>
		/// Despite its name, this writes at log4net Error level.
		/// </summary>
		public void CriticalError(string message)
		{
			if (isErrorEnabled)
			{
				log.Error(message);
			}
		}

		public void CriticalError(object message, Exception exception)
		{
			if (isErrorEnabled)
			{
				log.Error(message, exception);
			}
		}


		public void FatalError(string message)
		{
			if (isFatalEnabled)
			{
				log.Fatal(message);
			}
		}

		public void FatalErrorFormat(string message, params object[] parameters)
		{
			string logEntry = string.Format(message, parameters);
			this.FatalError(logEntry);
		}

		/// <summary>
		/// Calls log4net without the cached flag; log4net applies its own level check.
		/// </summary>
		public void FatalError(string message, Exception ex)
		{
			log.Fatal(message, ex);
		}


		public void Warning(string message)
		{
			if (isWarningEnabled)
			{
				log.Warn(message);
			}
		}

		public void WarningFormat(string message, params object[] parameters)
		{
			string logEntry = string.Format(message, parameters);
			this.Warning(logEntry);
		}

		public void Warning(string message, Exception exception)
		{
			if (isWarningEnabled)
			{
				log.Warn(message, exception);
			}
		}

		/// <summary>
		/// The timer starts as soon as it is constructed; disposing it writes the total time at
		/// Debug.
		/// </summary>
		public IASTimer GetTimer(string operationName)
		{
			return new ASTimer(this, operationName);
		}

	}
}
