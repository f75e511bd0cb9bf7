/*
 * Message type with no fields, used as the element type of the message sequences that ATC units
 * evaluate.
 */
namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
    public class EATCMessage
	{
		public EATCMessage () {}
	}
}
