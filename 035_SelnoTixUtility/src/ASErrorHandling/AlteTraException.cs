using System;

namespace SelnoTix.Utility.ASErrorHandling
{
	/// <summary>
	/// Abstract base for exceptions that are logged on construction through ASException. The third
	/// constructor lets derived types omit the sender and the inner exception, leaving ProgramName
	/// empty.
	/// </summary>
	public abstract class AlteTraException : ASException
	{
		protected AlteTraException() { }
		protected AlteTraException(SeverityLevel severityLevel, string message, Exception innerException, object sender) : base(severityLevel, message, innerException, sender) { }
		protected AlteTraException(SeverityLevel severityLevel, string message, Exception innerException = null) : base(severityLevel, message, innerException) { }
	}
}
