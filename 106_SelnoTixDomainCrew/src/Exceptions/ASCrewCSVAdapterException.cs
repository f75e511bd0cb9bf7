/*
 * Crew exception for CSV adapter failures, passing severity, message, inner exception and sender
 * straight to ASCrewException.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Crew.Exceptions
{
    public class ASCrewCSVAdapterException : ASCrewException
    {
        public ASCrewCSVAdapterException(SeverityLevel severity, string message, Exception innerException, object sender) : base(severity, message, innerException, sender)
        {
        }
    }
}
