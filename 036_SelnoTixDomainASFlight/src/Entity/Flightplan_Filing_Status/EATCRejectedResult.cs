/*
 * Rejected filing result: IsAccepted is false and RejectionCause returns the string passed to the
 * protected constructor.
 */
namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	public class EATCRejectedResult: EATCFilingResult
	{
		string m_Cause;
		protected EATCRejectedResult (string rejectionCause)
		{
			m_Cause = rejectionCause;
		}

		public string RejectionCause
		{
			get
			{
				return m_Cause;
			}
		}
			
		public override bool IsAccepted
		{
			get
			{
				return false;
			}
		}
	}
}
