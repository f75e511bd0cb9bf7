/*
 * Crew-specific ASInvalidDataException for an unreadable crew file; only the message is required,
 * while inner exception and sender default to null and severity to HIGH.
 */
using SelnoTix.Domain.ASMediator.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Crew.Exceptions
{
    public class ASCrewInvalidCrewFileException : ASInvalidDataException
    {
        public ASCrewInvalidCrewFileException(string message,
            Exception innerException = null,
            SeverityLevel severityLevel = SeverityLevel.HIGH, object sender = null)
            : base(message, innerException, severityLevel, sender)
        {
        }
    }
}
