/*
 * Base for accepted filing results: IsAccepted is fixed at true and the virtual flags default to
 * false, so each subclass overrides just the flag it represents.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	public class EATCAcceptedResult : EATCFilingResult
	{			
		List<string> m_Messages;

		protected EATCAcceptedResult ()
		{
			m_Messages = new List<string> ();
		}

		public override bool IsAccepted
		{
			get
			{
				return true;
			}
		}

		public virtual bool IsConditional 
		{
			get
			{
				return false;
			}
		}

		public virtual bool HasTimeSlot 
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// True only when the message list, created empty by the constructor, holds entries.
		/// </summary>
		public virtual bool HasMessages
		{
			get
			{
				return m_Messages.Count > 0;
			}
		}

		public virtual bool IsVirtual
		{
			get
			{
				return false;
			}
		}
	}
}
