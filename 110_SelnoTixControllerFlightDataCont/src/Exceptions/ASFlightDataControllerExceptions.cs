using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Controller.FlightDataController.Exceptions
{
    /// <summary>
    /// Controller exception. Overloads without a severity default to Error.
    /// </summary>
    public class ASFlightDataControllerException : ASException //extend to make this an exception class that SelnoTix will handle
    {
        /// <summary>
        /// Constructs the ASFlightDataControllerException class
        /// </summary>
        public ASFlightDataControllerException(SeverityLevel severityLevel, string message, Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
            // The assembly name is recorded only when no sender is given. The shorter overloads
            // pass a null sender without calling it.
            if (sender == null)
            {
                setAssemblyName(this);
            }
        }
        /// <summary>
        /// Constructs the ASFlightDataControllerException with SeverityLevel Error as default
        /// </summary>
        public ASFlightDataControllerException(string message) : base(SeverityLevel.Error, message, null, null) { }
        /// <summary>
        /// Constructs the ASFlightDataControllerException, uses the exception's message and SeverityLevel Error as default
        /// </summary>
        public ASFlightDataControllerException(Exception ex) : base(SeverityLevel.Error, ex.Message, ex, null) { }
        /// <summary>
        /// Constructs the ASFlightDataControllerException with SeverityLevel Error as default
        /// </summary>
        public ASFlightDataControllerException(string message, Exception innerException) : base(SeverityLevel.Error, message, innerException, null) { }
    }

    /// <summary>
    /// Exception for ATC sheet failures. Severity defaults to Error, and the assembly name is set
    /// only through the severity overload with no sender.
    /// </summary>
    public class ASFlightDataControllerATCSheetException : ASFlightDataControllerException //extend to make this an exception class that SelnoTix will handle
    {
        /// <summary>
        /// Constructs the ASFlightDataControllerATCSheetException class
        /// </summary>
        public ASFlightDataControllerATCSheetException(SeverityLevel severityLevel, string message, Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
            if (sender == null)
            {
                setAssemblyName(this);
            }
        }
        /// <summary>
        /// Constructs the ASFlightDataControllerATCSheetException with SeverityLevel Error as default
        /// </summary>
        public ASFlightDataControllerATCSheetException(string message) : base(SeverityLevel.Error, message, null, null) { }
        /// <summary>
        /// Constructs the ASFlightDataControllerATCSheetException, uses the exception's message and SeverityLevel Error as default
        /// </summary>
        public ASFlightDataControllerATCSheetException(Exception ex) : base(SeverityLevel.Error, ex.Message, ex, null) { }
        /// <summary>
        /// Constructs the ASFlightDataControllerATCSheetException with SeverityLevel Error as default
        /// </summary>
        public ASFlightDataControllerATCSheetException(string message, Exception innerException) : base(SeverityLevel.Error, message, innerException, null) { }
    }

    /// <summary>
    /// Exception for PDF failures. Severity defaults to Error, and the assembly name is set only
    /// through the severity overload with no sender.
    /// </summary>
    public class ASFlightDataControllerPDFException : ASFlightDataControllerException //extend to make this an exception class that SelnoTix will handle
    {
        /// <summary>
        /// Constructs the ASFlightDataControllerPDFException class
        /// </summary>
        public ASFlightDataControllerPDFException(SeverityLevel severityLevel, string message, Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
            if (sender == null)
            {
                setAssemblyName(this);
            }
        }
        /// <summary>
        /// Constructs the ASFlightDataControllerPDFException with SeverityLevel Error as default
        /// </summary>
        public ASFlightDataControllerPDFException(string message) : base(SeverityLevel.Error, message, null, null) { }
        /// <summary>
        /// Constructs the ASFlightDataControllerPDFException, uses the exception's message and SeverityLevel Error as default
        /// </summary>
        public ASFlightDataControllerPDFException(Exception ex) : base(SeverityLevel.Error, ex.Message, ex, null) { }
        /// <summary>
        /// Constructs the ASFlightDataControllerPDFException with SeverityLevel Error as default
        /// </summary>
        public ASFlightDataControllerPDFException(string message, Exception innerException) : base(SeverityLevel.Error, message, innerException, null) { }
    }
}
