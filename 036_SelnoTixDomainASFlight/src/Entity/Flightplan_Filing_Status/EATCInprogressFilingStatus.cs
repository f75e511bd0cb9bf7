/*
 * Status of a filing still under way, reporting whatever stage it was constructed with.
 */
namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	public class EATCInprogressFilingStatus : EATCFilingStatus
	{
		EATCStage m_Stage;
		public EATCInprogressFilingStatus(EATCStage stage)
		{
			m_Stage = stage;
		}

		public override EATCStage Stage {
			get {
				return m_Stage;
			}
		}
	}
}
