using System;

namespace SelnoTix.Utility.ASErrorHandling
{
	public abstract class ASApplicationException : ASException
	{
		protected ASApplicationException() { }
		/// <summary>
		/// Constructing one logs it at once through ASException, even if it is never thrown.
		/// </summary>
		protected ASApplicationException(SeverityLevel severityLevel, string message, Exception innerException, object sender) : base(severityLevel, message, innerException, sender) { }
		/// <summary>
		/// The same, for exceptions that name no sender (112's flight planning exceptions).
		/// </summary>
		protected ASApplicationException(SeverityLevel severityLevel, string message, Exception innerException) : this(severityLevel, message, innerException, null) { }
	}
}
