/*
 * Root of the aircraft exception types, derived from ASDomainException. Besides the default and
 * full constructors, it can wrap an existing exception and reuse that exception's message.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Aircraft
{


    public class ASAircraftException : ASDomainException
    {
        #region Construction

        public ASAircraftException() : base()
        {
        }

        public ASAircraftException(SeverityLevel severity, string message, Exception innerException, object sender) : base(severity, message, innerException, sender)
        {
        }

        /// <summary>
        /// The message is read from innerException.Message, so innerException must not be null.
        /// Severity defaults to WARNING and sender to null.
        /// </summary>
        public ASAircraftException(Exception innerException, SeverityLevel severity = SeverityLevel.WARNING, object sender = null) : base(severity, innerException.Message, innerException, sender)
        {
        }

        #endregion Construction
    }
}
