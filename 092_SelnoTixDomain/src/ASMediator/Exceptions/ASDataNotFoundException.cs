/*
 * Signals that requested data was not found; handlers that catch ASDataAccessException also
 * receive it, and all its arguments pass straight to that base.
 */
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASMediator.Exceptions
{
    public class ASDataNotFoundException : ASDataAccessException
    {
        public ASDataNotFoundException(string message, System.Exception innerException = null, SeverityLevel severityLevel = SeverityLevel.NONE, object sender = null)
            : base(message, innerException, severityLevel, sender)
        {
        }
    }
}
