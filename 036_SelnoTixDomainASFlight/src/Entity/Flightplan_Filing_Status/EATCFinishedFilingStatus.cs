/*
 * Status of a replied filing: it wraps the filing result passed in and reports the Replied stage
 * whatever that result is.
 */
namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	public class EATCFinishedFilingStatus : EATCFilingStatus
	{
		EATCFilingResult m_Result;
		public EATCFinishedFilingStatus (EATCFilingResult result)
		{
			m_Result = result;
		}

		public virtual EATCFilingResult FilingResult 
		{
			get {
				return m_Result;
			}
		}

		public override EATCStage Stage {
			get {
				return EATCStage.StageType.Replied;
			}
		}
	}
}
