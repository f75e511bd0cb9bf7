using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.Exceptions
{
    /// <summary>
    /// Custom <see cref="ASException"/> for exceptions in logs with the severity level of
    /// <see cref="SeverityLevel.Warning"/>. Warning exceptions are logged as timeouts
    /// </summary>
    public class ASFlightLogCalculationException : ASFlightException
    {
        /// <summary>
        /// Base type for the log calculation exceptions. Subclasses choose the default severity for
        /// their shortcut constructors.
        /// </summary>
        public ASFlightLogCalculationException(SeverityLevel severityLevel, string message, System.Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
            if (sender == null) setAssemblyName(this);
        }

        /// <summary>
        /// These shortcut constructors default to Warning severity.
        /// </summary>
        public ASFlightLogCalculationException(string message) : base(SeverityLevel.Warning, message) { }

        public ASFlightLogCalculationException(System.Exception ex) : base(SeverityLevel.Warning, ex.Message, ex) { }

        public ASFlightLogCalculationException(string message, System.Exception innerException) : base(SeverityLevel.Warning, message, innerException) { }
    }
}
