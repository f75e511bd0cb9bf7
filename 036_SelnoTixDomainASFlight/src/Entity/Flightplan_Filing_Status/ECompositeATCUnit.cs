/*
 * Represents two or three ATC units filed together as one unit. It offers no validators or filing
 * status of its own.
 */
using System;

namespace SelnoTix.Domain.ASFlight.Entity.Flightplan_Filing_Status
{
	public class ECompositeATCUnit : EATCUnit
	{
		#region	private member declarations
		private System.Collections.Generic.List<EATCUnit> m_ChildUnits;
		#endregion

		public ECompositeATCUnit(EATCUnit unit1, EATCUnit unit2, EATCUnit unit3 = null) : base("Multiple ATC", null)
		{
			m_ChildUnits = new System.Collections.Generic.List<EATCUnit>();
			// The first two units are required and a null throws; the third is optional.
			if (unit1 == null || unit2 == null)
				throw new System.Exception("Null argument for composite unit constructor");
			m_ChildUnits.Add(unit1);
			m_ChildUnits.Add(unit2);
			if (unit3 != null)
				m_ChildUnits.Add(unit3);
		}
		
		public override Business_Rules.EATCStageValidator CreateStageValidator()
		{
			// Callers must not ask the composite for validators; both factory methods throw
			// NotSupportedException.
			throw new NotSupportedException();
		}

		public override Business_Rules.EATCResponseValidator CreateResponseValidator()
		{
			throw new NotSupportedException();
		}

		protected override EATCFilingStatus createFilingStatus(EATCStage stage, EATCFilingResult result)
		{
			// No filing status is created for the composite; null is returned.
			return null;
		}
	}
}
