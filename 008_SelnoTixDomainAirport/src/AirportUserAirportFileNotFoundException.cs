/*
 * Raised for a missing user-airport file; it forwards the message, inner exception, severity
 * (Critical by default) and sender to AirportException.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.Airport
{
    public class AirportUserAirportFileNotFoundException : AirportException
    {
        #region CTORs

        public AirportUserAirportFileNotFoundException(string message, Exception innerException = null, SeverityLevel severityLevel = SeverityLevel.Critical, object sender = null)
            : base(message, innerException, severityLevel, sender)
        {
        }

        #endregion CTORs
    }
}
