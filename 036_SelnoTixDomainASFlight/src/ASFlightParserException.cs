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
        /// This keeps the exception only in the private field and calls the parameterless base, so
        /// no inner exception or message reaches the base class.
        /// </summary>
        public ASFlightParserException(Exception sEx) 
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
