/*
 * Abstract base for domain exceptions; creating one with a severity logs it through ASException.
 */
using System;

namespace SelnoTix.Utility.ASErrorHandling
{

	public abstract class ASDomainException : ASException
	{
		protected ASDomainException() { }
		protected ASDomainException(SeverityLevel severityLevel, string message, Exception innerException, object sender) : base(severityLevel, message, innerException, sender) { }
	}
}
