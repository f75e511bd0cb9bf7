/*
 * Abstract filing status whose subclasses report the stage the filing has reached.
 */
namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	public abstract class EATCFilingStatus
    {
        public abstract EATCStage Stage { get; }
    }
}
