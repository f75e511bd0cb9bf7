/*
 * Accepted result marked conditional, carrying the alternative ATC flight plan text given to its
 * protected constructor; every other flag keeps its inherited value.
 */
namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	public class EATCConditionalAcceptedResult: EATCAcceptedResult
	{
		string m_AlternativeATCFlightplan;
		protected EATCConditionalAcceptedResult (string alternativeATCFlightplan)
		{
			m_AlternativeATCFlightplan = alternativeATCFlightplan;
		}

		public string AlternativeATCFlightplan
		{
			get
			{
				return m_AlternativeATCFlightplan;
			}
		}

		public override bool IsConditional
		{
			get
			{
				return true;
			}
		}
	}
}
