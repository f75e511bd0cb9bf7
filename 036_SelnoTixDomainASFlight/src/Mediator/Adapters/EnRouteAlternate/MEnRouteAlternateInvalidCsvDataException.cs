/*
 * Declares a more specific subtype of MEnRouteAlternateInvalidDataException that adds no members
 * of its own.
 */
namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.EnRouteAlternate
{
	using System;

	public class MEnRouteAlternateInvalidCsvDataException : MEnRouteAlternateInvalidDataException
	{
		/// <summary>
		/// Passes the message and inner exception unchanged to the base constructor.
		/// </summary>
		public MEnRouteAlternateInvalidCsvDataException(string msg, Exception innerEx) : base(msg, innerEx)
		{
		}
	}
}
