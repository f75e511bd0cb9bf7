namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	/// <summary>
	/// Acceptance marked as virtual. It adds no data of its own.
	/// </summary>
	public class EATCVirtualAcceptedResult : EATCAcceptedResult
	{
		protected EATCVirtualAcceptedResult() {}

		public override bool IsVirtual {
			get {
				return true;
			}
		}
	}
}
