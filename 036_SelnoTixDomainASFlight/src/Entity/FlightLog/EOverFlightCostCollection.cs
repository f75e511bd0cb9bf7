/*
 * Extends a list of per-FIR overflight costs with a computed sum of their costs.
 */
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.ASFlight.Entity.FlightLog
{
	/// <summary>
	/// Extended list of overflight costs.
	/// </summary>
	public class EOverFlightCostCollection : System.Collections.Generic.List<EOverFlightCost>
	{
        #region Public properties
        public ASMoney TotalOverflightCosts
		{
			get
			{
				ASMoney retMoney = new ASMoney();
				// The sum starts from a default ASMoney, so an empty list yields that default.
				ForEach(c => retMoney += c.Cost);
				return retMoney;
			}
		}
		#endregion
	}
}
