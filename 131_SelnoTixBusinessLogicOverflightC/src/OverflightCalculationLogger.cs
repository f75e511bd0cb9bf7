/*
 * Sends calculation messages to an ASLog, each placed into the "Overflight Calculation - {0}"
 * pattern, so "route parsed" is logged as "Overflight Calculation - route parsed".
 */
using SelnoTix.OverflightCost.Core;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.BusinessLogic.OverflightCost
{
    public class OverflightCalculationLogger : ICalculationLogger
    {
        private readonly ASLog asLog;
        private const string LogPrefix = "Overflight Calculation - {0}";

        public OverflightCalculationLogger(ASLog aslog)
        {
            this.asLog = aslog;
        }

        public void Info(string message)
        {
            asLog.InfoFormat(LogPrefix, message);
        }

        public void Warning(string message)
        {
            asLog.WarningFormat(LogPrefix, message);
        }

        /// <summary>
        /// Error messages go through FatalErrorFormat, so they are logged at the fatal level.
        /// </summary>
        public void Error(string message)
        {
            asLog.FatalErrorFormat(LogPrefix, message);
        }

        public void Debug(string message)
        {
            asLog.DebugFormat(LogPrefix, message);
        }
    }
}
