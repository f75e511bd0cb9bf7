/*
 * Abstract root of filing outcomes; the accepted and rejected subclasses fix IsAccepted to true or
 * false.
 */
namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	public abstract class EATCFilingResult
	{	
		public abstract bool IsAccepted { get; }
	}
}
