/*
 * Marks failures raised while reading or writing data, passing message, inner exception, severity
 * and sender unchanged to the mediator exception base.
 */
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASMediator.Exceptions
{
    public class ASDataAccessException : ASMediatorException
    {
        public ASDataAccessException(string message, System.Exception innerException = null, SeverityLevel severityLevel = SeverityLevel.NONE, object sender = null)
            : base(message, innerException, severityLevel, sender)
        {
        }
    }
}
