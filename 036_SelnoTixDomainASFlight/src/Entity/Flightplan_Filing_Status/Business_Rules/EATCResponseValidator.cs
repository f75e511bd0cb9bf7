using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status.Business_Rules
{
	/// <summary>
	/// Base class for responding to an ATC message sequence.
	/// </summary>
	public class EATCResponseValidator
	{
		/// <summary>
		/// Base behaviour yields no result (null) for any message sequence, including an empty one.
		/// </summary>
		public virtual EATCFilingResult EvaluateStatus(List<EATCMessage> messageSequence)
		{
			return null;
		}
	}
}
