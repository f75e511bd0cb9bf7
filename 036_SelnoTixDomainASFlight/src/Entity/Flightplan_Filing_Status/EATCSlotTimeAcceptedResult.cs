/*
 * Accepted result with a slot: HasTimeSlot is overridden to true and SlotTime returns the DateTime
 * passed to the protected constructor.
 */
using System;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	public class EATCSlotTimeAcceptedResult: EATCAcceptedResult
	{
		DateTime m_SlotTime;
		protected EATCSlotTimeAcceptedResult (DateTime slotTime)
		{
			m_SlotTime = slotTime;
		}

		public override bool HasTimeSlot
		{
			get
			{
				return true;
			}
		}
			
		public virtual DateTime SlotTime 
		{
			get
			{
				return m_SlotTime;
			}
		}
	}
}
