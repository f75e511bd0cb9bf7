/*
 * Crew domain exception built on ASDomainException. The four-argument constructor passes every
 * value through; the shorter ones fix severity at HIGH, pass a null sender, and pass null for
 * whichever of message or inner exception is not given.
 */
using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.Crew
{
    public class ASCrewException : ASDomainException
    {
        public ASCrewException()
        {
        }

        public ASCrewException(SeverityLevel severity, string message, Exception innerException, object sender) : base(severity, message, innerException, sender)
        {
        }

        public ASCrewException(string message) : 
            base(SeverityLevel.HIGH, message, null, null){}

        public ASCrewException(Exception innnerEx) : 
            base(SeverityLevel.HIGH, null, innnerEx, null){}

        public ASCrewException(string msg, Exception innnerEx) : 
            base(SeverityLevel.HIGH, msg, innnerEx, null){}
    }
}
