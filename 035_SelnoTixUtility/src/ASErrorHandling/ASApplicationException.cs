/*
 * Abstract base for application-level exceptions. Each constructor with a severity passes
 * severity, message, inner exception and an optional sender down to ASException, whose constructor
 * logs the exception as soon as it is created. The two shorter forms pass a null sender, so
 * ProgramName stays empty.
 */
using System;

namespace SelnoTix.Utility.ASErrorHandling
{
	public abstract class ASApplicationException : ASException
	{
		protected ASApplicationException() { }
		protected ASApplicationException(SeverityLevel severityLevel, string message, Exception innerException, object sender) : base(severityLevel, message, innerException, sender) { }
		// The forms without a sender that 121's ASMassAndBalanceException calls.
		protected ASApplicationException(SeverityLevel severityLevel, string message) : this(severityLevel, message, null, null) { }
		protected ASApplicationException(SeverityLevel severityLevel, string message, Exception innerException) : this(severityLevel, message, innerException, null) { }
	}
}
