/*
 * Exception for route-comparison problems that derives straight from ASException. The short
 * constructors always set the severity to Warning. The full constructor lets the caller pick the
 * severity and, when no sender is given, calls setAssemblyName on the new instance.
 */
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight.Exceptions
{
    /// <summary>
    /// Custom <see cref="ASException"/> for exceptions in logs with the severity level of
    /// <see cref="SeverityLevel.Warning"/>.
    /// </summary>
    public class ASFlightRouteCompareException : ASException
    {
        public ASFlightRouteCompareException(SeverityLevel severityLevel, string message, System.Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
            if (sender == null) setAssemblyName(this);
        }

        public ASFlightRouteCompareException(string message) : base(SeverityLevel.Warning, message) { }

        /// <summary>
        /// The message is copied from the wrapped exception's Message, so a null ex throws
        /// NullReferenceException before the base constructor runs.
        /// </summary>
        public ASFlightRouteCompareException(System.Exception ex) : base(SeverityLevel.Warning, ex.Message, ex) { }

        public ASFlightRouteCompareException(string message, System.Exception innerException) : base(SeverityLevel.Warning, message, innerException) { }
    }
}
