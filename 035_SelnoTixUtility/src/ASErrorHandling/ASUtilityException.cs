/*
 * Abstract base for utility exceptions; creating one with a severity logs it through ASException.
 */
using System;

namespace SelnoTix.Utility.ASErrorHandling
{
	public abstract class ASUtilityException : ASException
	{
		protected ASUtilityException() { }
		protected ASUtilityException(SeverityLevel severityLevel, string message, Exception innerException, object sender) : base(severityLevel, message, innerException, sender) { }
	}
}
