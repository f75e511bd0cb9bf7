using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.Exceptions
{
    /// <summary>
    /// Custom <see cref="ASException"/> for exceptions in logs with the severity level of
    /// <see cref="SeverityLevel.Warning"/>. Warning exceptions are logged as timeouts
    /// </summary>
    public class ASFlightTimeoutCalculationException : ASFlightLogCalculationException
    {
        /// <summary>
        /// When no sender is passed, the assembly name is recorded through setAssemblyName instead.
        /// </summary>
        public ASFlightTimeoutCalculationException(SeverityLevel severityLevel, string message, System.Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
            if (sender == null) setAssemblyName(this);
        }

        /// <summary>
        /// These shortcut constructors always use Warning severity.
        /// </summary>
        public ASFlightTimeoutCalculationException(string message) : base(SeverityLevel.Warning, message) { }

        public ASFlightTimeoutCalculationException(System.Exception ex) : base(SeverityLevel.Warning, ex.Message, ex) { }

        public ASFlightTimeoutCalculationException(string message, System.Exception innerException) : base(SeverityLevel.Warning, message, innerException) { }
    }
}
