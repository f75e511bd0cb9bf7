/*
 * Immutable log record with a severity and a message, created only through the four static
 * factories; a null message is stored as an empty string. LoggerWrapper adds one entry per logged
 * call, so a context can return its own log alongside the result.
 */
using System;

namespace SelnoTix.OverflightCost.Core
{
    public class LogEntry
    {
        public enum Types
        {
            Debug,
            Info,
            Warning,
            Error
        }

        private LogEntry(Types type, string message)
        {
            Type = type;
            Message = message ?? string.Empty;
        }

        public Types Type { get; private set; }

        public string Message { get; private set; }

        public static LogEntry Info(string message)
        {
            return new LogEntry(Types.Info, message);
        }

        public static LogEntry Warning(string message)
        {
            return new LogEntry(Types.Warning, message);
        }

        public static LogEntry Error(string message = null)
        {
            return new LogEntry(Types.Error, message);
        }

        public static LogEntry Debug(string message)
        {
            return new LogEntry(Types.Debug, message);
        }

        public Exception Exception { get; private set; }
    }
}
