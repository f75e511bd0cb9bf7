/*
 * Wraps an arbitrary exception as a concrete ASException. The single-argument form marks it Fatal
 * with no message of its own, so constructing it logs through the fatal path.
 */
using System;

using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Utility.ASErrorHandling
{
	public class ASLegacyException : ASException
	{
		protected ASLegacyException() { }

		public ASLegacyException(Exception ex) : base(SeverityLevel.Fatal, null, ex, null)
		{
		}

		public ASLegacyException(SeverityLevel severityLevel, string message, Exception innerException, object sender) : base(severityLevel, message, innerException, sender) { }
	}
}
