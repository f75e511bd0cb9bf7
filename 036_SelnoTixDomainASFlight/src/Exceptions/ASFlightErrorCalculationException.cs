using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.Exceptions
{
    /// <summary>
    /// Custom <see cref="ASException"/> for exceptions in logs with the severity level of
    /// <see cref="SeverityLevel.Error"/>. Error exceptions are logged as errors
    /// </summary>
    public class ASFlightErrorCalculationException : ASFlightLogCalculationException
    {
        /// <summary>
        /// When no sender is passed, the assembly name is recorded through setAssemblyName instead.
        /// </summary>
        public ASFlightErrorCalculationException(SeverityLevel severityLevel, string message, System.Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
            if (sender == null) setAssemblyName(this);
        }

        /// <summary>
        /// These shortcut constructors always use Error severity, unlike the base type's Warning
        /// default.
        /// </summary>
        public ASFlightErrorCalculationException(string message) : base(SeverityLevel.Error, message) { }

        public ASFlightErrorCalculationException(System.Exception ex) : base(SeverityLevel.Error, ex.Message, ex) { }

        public ASFlightErrorCalculationException(string message, System.Exception innerException) : base(SeverityLevel.Error, message, innerException) { }
    }
}
