/*
 * Holds two independent boolean flags with no behaviour.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
	public class EFlightSpecificationState
	{
		public bool IsModifiedFlight { get; set; }
		public bool IsInitialized { get; set; }
	}
}
