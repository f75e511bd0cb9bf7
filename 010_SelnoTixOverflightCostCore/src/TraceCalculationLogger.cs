/*
 * Routes calculation log messages to a shared TraceSource, mapping each level to a TraceEventType,
 * with debug mapped to Verbose. Whether anything is written depends on the listeners and switch
 * configured for that source name.
 */
using System.Diagnostics;

namespace SelnoTix.OverflightCost.Core
{
    /// <summary>
    /// Calculation logger writing to a <see cref="TraceSource"/>.
    /// </summary>
    public class TraceCalculationLogger : ICalculationLogger
    {
        private const string OverflightCostTrace = "SelnoTix.OverflightCost";

        /// <summary>
        /// Static, so every logger instance writes through one source and its listeners.
        /// </summary>
        private static readonly TraceSource traceSource = new TraceSource(OverflightCostTrace);

        /// <inheritdoc />
        public void Error(string message) => traceSource.TraceEvent(TraceEventType.Error, 1, message);

        /// <inheritdoc />
        public void Info(string message) => traceSource.TraceEvent(TraceEventType.Information, 1, message);

        /// <inheritdoc />
        public void Warning(string message) => traceSource.TraceEvent(TraceEventType.Warning, 1, message);

        /// <inheritdoc />
        public void Debug(string message) => traceSource.TraceEvent(TraceEventType.Verbose, 1, message);
    }
}
