using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASMediator
{
    /// <summary>
    /// Raised by the mediator layer (managers, repositories and their data access); base of the
    /// data-access exceptions.
    /// </summary>
    public class ASMediatorException : ASDomainException
    {
        public ASMediatorException(string message, System.Exception innerException = null, SeverityLevel severityLevel = SeverityLevel.NONE, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
        }
    }
}
