/*
 * Defines an ASException subtype for recoverable user errors. The three short constructors fix the
 * severity at RECOVERABLEUSER and pass a null sender, while the full constructor accepts any
 * severity and an optional sender.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace PPS8SettingsManager.Exceptions
{
    public class ASAutoDispatchUserException : ASException
    {
        public ASAutoDispatchUserException(SeverityLevel severityLevel, string message, Exception innerException = null, object sender = null)
            : base(severityLevel, message, innerException, sender)
        {
            if (sender == null)
            {
                // With no sender given, the exception passes itself to setAssemblyName. The short
                // constructors also pass a null sender but call the base directly, so they skip
                // this step.
                this.setAssemblyName(this);
            }
        }

        public ASAutoDispatchUserException(string message)
            : base(SeverityLevel.RECOVERABLEUSER, message, null, null)
        { }

        public ASAutoDispatchUserException(Exception ex)
            : base(SeverityLevel.RECOVERABLEUSER, ex.Message, ex, null)
        { }

        public ASAutoDispatchUserException(string message, Exception innerException)
            : base(SeverityLevel.RECOVERABLEUSER, message, innerException, null)
        { }
    }
}
