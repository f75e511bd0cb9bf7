using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Controller.FlightDataController.Exceptions
{
    /// <summary>
    /// Should be thrown by the ASFlightDataControllerService when it is unable to load the necessary pdf file
    /// </summary>
    public class ASFlightDataControllerPDFFlightLogException : ASFlightDataControllerException
    {
        /// <summary>
        /// Creates a new ASFlightDataControllerPDFFlightLogException
        /// </summary>
        /// <param name="severityLevel">The severity level</param>
        /// <param name="message">The message</param>
        /// <param name="innerException">The optional inner exception</param>
        /// <param name="sender">The sender of the exception</param>
        public ASFlightDataControllerPDFFlightLogException(SeverityLevel severityLevel, string message, Exception innerException = null, object sender = null) :
            base(severityLevel, message, innerException, sender)
        {
            // Only the first constructor records an assembly name, and only when no sender is
            // given; the other constructors pass a null sender but skip this step.
            if (sender == null)
            {
                // The exception passes itself, so the assembly name comes from this exception type
                // rather than from a caller.
                this.setAssemblyName(this);
            }
        }

        /// <summary>
        /// Creates a new ASFlightDataControllerPDFFlightLogException
        /// </summary>
        /// <param name="message"></param>
        public ASFlightDataControllerPDFFlightLogException(string message) :
            base(SeverityLevel.critical, message, null, null)
        {
        }

        /// <summary>
        /// Creates a new ASFlightDataControllerPDFFlightLogException
        /// </summary>
        /// <param name="ex"></param>
        public ASFlightDataControllerPDFFlightLogException(Exception ex) :
            base(SeverityLevel.critical, ex.Message, ex, null)
        {
        }

        /// <summary>
        /// Creates a new ASFlightDataControllerPDFFlightLogException
        /// </summary>
        /// <param name="message"></param>
        /// <param name="innerException"></param>
        public ASFlightDataControllerPDFFlightLogException(string message, Exception innerException) :
            base(SeverityLevel.critical, message, innerException)
        {
        }
    }
}
