/*
 * Defines the exception for PDF creation failures, with constructors that pass severity, message,
 * inner exception and sender to ASUtilityException.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Foundation.LegacyPDFCreator
{
	public class ASLegacyPDFCreatorException : ASUtilityException
	{
		public ASLegacyPDFCreatorException(SeverityLevel severity, string message, Exception innerException, Object sender)
			: base(severity, message, innerException, sender)
		{ }

		/// <summary>
		/// Severity defaults to Error and sender to null.
		/// </summary>
		public ASLegacyPDFCreatorException(string msg, Exception ex)
			: base(SeverityLevel.Error, msg, ex, null)
		{ }
		public ASLegacyPDFCreatorException(string msg)
			: base(SeverityLevel.Error, msg, null, null)
		{ }

		/// <summary>
		/// Reuses the inner exception's message, so innerException must not be null.
		/// </summary>
		public ASLegacyPDFCreatorException(Exception innerException, SeverityLevel severity = SeverityLevel.Error, object sender = null)
			: base(severity, innerException.Message, innerException, sender)
		{ }
	}
}
