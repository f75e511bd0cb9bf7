/*
 * Domain exception with Severe level and a fixed message, raised when authentication for runway
 * analysis fails; it wraps the underlying cause and the sender.
 */
using System;

using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASRWAnalysis.Exceptions
{
    public class ASRWAnalysisAuthentificationFailedException : ASDomainException
    {
        public ASRWAnalysisAuthentificationFailedException(string customerUserName, string integratorUserName, Exception innerException, object sender):
            base(SeverityLevel.Severe, "APG Authentification failed", innerException, sender)
        {

        }
    }
}
