/*
 * Signals a failed data connection; severity defaults to NONE and the optional inner exception and
 * sender to null, and all four go unchanged to ASDataAccessException.
 */
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASMediator.Exceptions.DataAccessExceptions
{
    public class ASDataConnectionFailedException : ASDataAccessException
    {
        public ASDataConnectionFailedException(string message, System.Exception innerException = null, SeverityLevel severityLevel = SeverityLevel.NONE, object sender = null)
            : base(message, innerException, severityLevel, sender)
        {
        }
    }
}
