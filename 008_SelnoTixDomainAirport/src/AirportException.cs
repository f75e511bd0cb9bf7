/*
 * Base exception for the airport domain, built on ASException. Each overload that takes a message
 * passes severity MediumCritical unless the first overload is given another, along with the
 * message, an optional inner exception and an optional sender.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;
namespace SelnoTix.Domain.Airport
{
    public class AirportException : ASException
    {
        public AirportException(String message, Exception innerException = null, SeverityLevel severityLevel = SeverityLevel.MediumCritical, object sender = null) : base(severityLevel, message, innerException, sender) { }

        /// <summary>
        /// Keeps only the message; the given exception is not stored as the inner exception.
        /// </summary>
        public AirportException(Exception ex) : this(ex.Message)
        { }

        public AirportException(string message) : base(SeverityLevel.MediumCritical, message, null, null) { }

        public AirportException(string message, Exception ex) : base(SeverityLevel.MediumCritical, message, ex, null) { }

        public AirportException() { }
    }
}
