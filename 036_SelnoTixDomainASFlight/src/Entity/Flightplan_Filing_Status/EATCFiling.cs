/*
 * Builds an ATC unit chain when created, and reports the filing status by evaluating that chain
 * against an empty message list.
 */
using SelnoTix.Domain.ASFlight.FlightLog;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
    public class EATCFiling
	{
		private EFlightLog m_FlightLog;
		private EATCUnit m_ATCUnitSequence;

		public EATCFiling (EFlightLog flightLog)
		{
			m_FlightLog = flightLog;
			m_ATCUnitSequence = initialiseATCUnits ();
		}

		/// <summary>
		/// Called from the constructor, so an override runs before the derived constructor's body.
		/// </summary>
		protected virtual EATCUnit initialiseATCUnits()
		{
			return new ECompositeATCUnit (new ECFMUATCUnit (), new EFAAATCUnit (), null);
		}
			
		public EATCFilingStatus GetFilingStatus()
		{
			return m_ATCUnitSequence.EvaluateStatus(new List<EATCMessage>());
		}
	}
}
