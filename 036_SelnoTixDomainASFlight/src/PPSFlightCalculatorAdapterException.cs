using SelnoTix.Utility.ASErrorHandling;
using System;

namespace SelnoTix.Domain.ASFlight
{
	/// <summary>
	/// The exception that is thrown when an error occurs in the flight calculator adapter.
	/// </summary>
	public class PPSFlightCalculatorAdapterException : ASFlightException
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="PPSFlightCalculatorAdapterException"/> class.
		/// </summary>
		/// <param name="ex">The ex.</param>
		public PPSFlightCalculatorAdapterException(Exception ex) : base(ex, SeverityLevel.Critical) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="PPSFlightCalculatorAdapterException"/> class.
		/// </summary>
		/// <param name="message">The message.</param>
		public PPSFlightCalculatorAdapterException(string message) : base(message, SeverityLevel.Critical) { }

		/// <summary>
		/// Initializes a new instance of the <see cref="PPSFlightCalculatorAdapterException"/> class.
		/// </summary>
		public PPSFlightCalculatorAdapterException() : base() { }
	}
}
