/*
 * Signals data that was invalid; it derives from ASDataAccessException, so catching that base also
 * catches it, and every constructor argument is forwarded unchanged.
 */
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASMediator.Exceptions
{
    public class ASInvalidDataException : ASDataAccessException
    {
        public ASInvalidDataException(string message, System.Exception innerException = null, SeverityLevel severityLevel = SeverityLevel.NONE, object sender = null)
            : base(message, innerException, severityLevel, sender)
        {
        }
    }
}
