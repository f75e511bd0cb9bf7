/*
 * Adapts the Microsoft.Extensions.Logging ILogger interface onto ASLog. Every message, whatever
 * its category, goes to the one logger ASLogManager keeps under the ASLogManager type name. Log
 * maps the LogLevel to a SeverityLevel, then picks the ASLog overload with or without an
 * exception. IsEnabled answers from that logger's cached level flags.
 */
using System;
using Microsoft.Extensions.Logging;
using LogLevel = Microsoft.Extensions.Logging.LogLevel;

namespace SelnoTix.Utility.ASErrorHandling
{
	public class LoggingAbstractionsLogger : ILogger
	{

		public void Log<TState>(LogLevel logLevel, EventId eventId, TState state, Exception exception, Func<TState, Exception, string> formatter)
		{

			// After the first call, this is a locked dictionary lookup in the manager.
			var logger = ASLogManager.Instance.GetLogger(typeof(ASLogManager));

			var severity = ConvertToSeverity(logLevel);

			// The message is built before ASLog checks its level flag, so the formatter runs even
			// when that level is off.
			var msg = formatter.Invoke(state, exception);

			switch (severity)
			{
				// Fatal with an exception calls the overload that skips the cached flag and leaves
				// filtering to log4net.
				case SeverityLevel.Fatal:
					if (exception == null)
						logger.FatalError(msg);
					else
						logger.FatalError(msg, exception);
					break;

				case SeverityLevel.Error:
					if (exception == null)
						logger.CriticalError(msg);
					else
						logger.CriticalError(msg, exception);
					break;

				case SeverityLevel.Warning:
					if (exception == null)
						logger.Warning(msg);
					else
						logger.Warning(msg, exception);
					break;

				case SeverityLevel.Information:
					if (exception == null)
						logger.Info(msg);
					else
						logger.Info(msg, exception);
					break;

				case SeverityLevel.Debug:
					if (exception == null)
						logger.Debug(msg);
					else
						logger.Debug(msg, exception);
					break;

				default:
					logger.FatalError($"Severity type: {severity} not supported!");
					break;
			}

		}

		/// <summary>
		/// Critical and None both map to Fatal, and Trace and Debug both map to Debug. For example,
		/// a Trace message is written at log4net Debug level.
		/// </summary>
		private SeverityLevel ConvertToSeverity(LogLevel logLevel)
		{
			switch (logLevel)
			{
				case LogLevel.Critical:
					return SeverityLevel.Fatal;
				case LogLevel.Debug:
					return SeverityLevel.Debug;
				case LogLevel.Error:
					return SeverityLevel.Error;
				case LogLevel.Information:
					return SeverityLevel.Information;
				// IsEnabled(None) returns false, but a message logged at None without that check
				// is written as fatal.
				case LogLevel.None:
					return SeverityLevel.Fatal;
				case LogLevel.Trace:
					return SeverityLevel.Debug;
				case LogLevel.Warning:
					return SeverityLevel.Warning;
				default:
					// Numeric values outside the defined enum members end up here and throw.
					throw new ArgumentOutOfRangeException(nameof(logLevel), logLevel, null);
			}
		}

		public bool IsEnabled(LogLevel logLevel)
		{
			switch (logLevel)
			{
				// Checks the Fatal flag, matching the Critical-to-Fatal mapping in
				// ConvertToSeverity.
				case LogLevel.Critical:
					return ASLogManager.Instance.GetLogger(typeof(ASLogManager)).isFatalEnabled;
				case LogLevel.Debug:
					return ASLogManager.Instance.GetLogger(typeof(ASLogManager)).isDebugEnabled;
				case LogLevel.Error:
					return ASLogManager.Instance.GetLogger(typeof(ASLogManager)).isErrorEnabled;
				case LogLevel.Information:
					return ASLogManager.Instance.GetLogger(typeof(ASLogManager)).isInfoEnabled;
				case LogLevel.None:
					return false;
				case LogLevel.Trace:
					return ASLogManager.Instance.GetLogger(typeof(ASLogManager)).isDebugEnabled;
				case LogLevel.Warning:
					return ASLogManager.Instance.GetLogger(typeof(ASLogManager)).isWarningEnabled;
				default:
					throw new ArgumentOutOfRangeException(nameof(logLevel), logLevel, null);
			}
		}


		/// <summary>
		/// Returns null. A using statement accepts a null resource, so scoped callers run with no
		/// scope state recorded.
		/// </summary>
		public IDisposable BeginScope<TState>(TState state)
		{
			return null;
		}
	}
}
