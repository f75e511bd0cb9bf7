using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight
{
    public class ASFlightParserException : ASFlightException
    {
        public ASFlightParserException() { }
        public ASFlightParserException(string message) 
            : base(message, SeverityLevel.Critical) { }

        public ASFlightParserException(string msg, Exception ex)
            : base(msg, ex, SeverityLevel.Critical)
        {
        }
        /// <summary>
        /// This keeps the exception in the private field and passes it with its message to the base
        /// class as the inner exception.
        /// </summary>
        public ASFlightParserException(Exception sEx) 
            : base(sEx != null ? sEx.Message : null, sEx, SeverityLevel.Critical)
        {
            m_Exception = sEx;
        }

        protected ASFlightParserException(SeverityLevel severityLevel, string message, Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
        }

        Exception m_Exception;         
    }
}
