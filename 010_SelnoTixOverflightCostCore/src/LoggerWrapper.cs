/*
 * Forwards each message to an underlying logger while keeping its own list of entries. The
 * forwarded text passes through messageWrapper, so the external logger can receive a prefix, while
 * Entries stores the original message. A null logger falls back to EmptyLogger, so entries are
 * still collected even when nothing is forwarded.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    internal class LoggerWrapper : ICalculationLogger
    {
        private readonly ICalculationLogger logger;
        private readonly Func<string, string> messageWrapper;
        private readonly List<LogEntry> entries = new List<LogEntry>();

        public LoggerWrapper(ICalculationLogger logger, Func<string, string> messageWrapper)
        {
            this.logger = logger ?? EmptyLogger.Instance;
            this.messageWrapper = messageWrapper;
        }

        public void Error(string message)
        {
            entries.Add(LogEntry.Error(message));
            logger.Error(messageWrapper.Invoke(message));
        }

        public void Info(string message)
        {
            entries.Add(LogEntry.Info(message));
            logger.Info(messageWrapper.Invoke(message));
        }

        public void Warning(string message)
        {
            entries.Add(LogEntry.Warning(message));
            logger.Warning(messageWrapper.Invoke(message));
        }

        public void Debug(string message)
        {
            entries.Add(LogEntry.Debug(message));
            logger.Debug(messageWrapper.Invoke(message));
        }

        public IReadOnlyList<LogEntry> Entries => entries;
    }
}
