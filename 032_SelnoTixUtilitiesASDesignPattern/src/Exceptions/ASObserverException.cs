/*
 * Exception type for observer-pattern failures, derived from ASUtilityException. The shorter
 * constructors fix the severity at HIGH and pass no sender. The full constructor takes the
 * severity explicitly and, when no sender is given, calls setAssemblyName on itself.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utilities.ASDesignPatterns.Exceptions
{
    public class ASObserverException : ASUtilityException
    {
        public ASObserverException(SeverityLevel severityLevel,
                                    string message,
                                    Exception innerException = null,
                                    Object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
            if (sender == null) this.setAssemblyName(this);
        }

        public ASObserverException(string message)
            : base(SeverityLevel.HIGH, message, null, null)
        {
        }

        /// <summary>
        /// Copies the wrapped exception's message and keeps that exception as the inner exception.
        /// </summary>
        public ASObserverException(Exception ex)
            : base(SeverityLevel.HIGH, ex.Message, ex, null)
        {
        }

        public ASObserverException(string message, Exception innerException)
            : base(SeverityLevel.HIGH, message, innerException, null)
        {
        }
    }
}
