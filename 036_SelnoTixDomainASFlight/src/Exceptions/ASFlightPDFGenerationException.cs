using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.Exceptions
{
    /// <summary>
    /// Custom <see cref="ASException"/> for exceptions in logs for PDF generation with the severity
    /// level of <see cref="SeverityLevel.Error"/>. Error exceptions are logged as critical errors.
    /// </summary>
    public class ASFlightPDFGenerationException : ASFlightException
    {
        /// <summary>
        /// Severity defaults to Error, but callers can override it. This constructor does not call
        /// setAssemblyName.
        /// </summary>
        public ASFlightPDFGenerationException(string message, System.Exception innerException = null, SeverityLevel severityLevel = SeverityLevel.Error, object sender = null) : base(severityLevel, message, innerException, sender) { }
    }
}
