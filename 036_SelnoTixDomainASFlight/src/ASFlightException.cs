/*
 * Base exception for the flight domain: the constructors forward severity, message and inner
 * exception to ASDomainException and default the severity to Critical, and the public ones pass
 * Assembly.GetCallingAssembly() as the sender.
 */
using System;
using System.Reflection;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASFlight
{
    public class ASFlightException : ASDomainException
    {
        public ASFlightException() { }
        public ASFlightException(string message, SeverityLevel level = SeverityLevel.Critical)
            :base(level, message, null, Assembly.GetCallingAssembly())
            {}
        public ASFlightException(string msg, Exception ex, SeverityLevel level = SeverityLevel.Critical)
            :base(level, msg, ex, Assembly.GetCallingAssembly())
        {            
        }
        /// <summary>
        /// Uses the fixed message "ASFlightException error" and also keeps the wrapped exception in
        /// m_Exception.
        /// </summary>
        public ASFlightException(Exception sEx, SeverityLevel level = SeverityLevel.Critical)
        :base(level, "ASFlightException error", sEx, Assembly.GetCallingAssembly())
        {
            m_Exception = sEx;
        }
        /// <summary>
        /// Lets subclasses supply their own sender instead of the calling assembly.
        /// </summary>
        protected ASFlightException(SeverityLevel severityLevel, string message, Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
        }
        /// <summary>
        /// Set only by the constructor that wraps an exception; every other constructor leaves it
        /// null.
        /// </summary>
        Exception m_Exception; 
    }
}
