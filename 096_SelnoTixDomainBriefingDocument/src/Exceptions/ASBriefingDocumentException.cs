/*
 * A briefing-document error type that forwards every argument to the ASException base. The short
 * constructor passes null for both the inner exception and the sender.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.BriefingDocument.Exceptions
{
    public class ASBriefingDocumentException : ASException
    {
        public ASBriefingDocumentException(SeverityLevel severityLevel, string message, Exception innerException, Object sender)
            : base(severityLevel, message, innerException, sender)
        {
        }

        public ASBriefingDocumentException(SeverityLevel severityLevel, string message)
            : this(severityLevel, message, null, null)
        {
        }
    }
}
