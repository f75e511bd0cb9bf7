using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASFlight.Entity.FlightLog
{
	/// <summary>
	/// Overflight cost and distance for a single Fir
	/// </summary>
	public class EOverFlightCost
	{
        /// <summary>
        /// Airspace the distance and cost apply to.
        /// </summary>
        public IEAirspace Fir { get; set; }
		public ASLength DistanceInFir { get; set; }
		public ASMoney Cost { get; set; }
	}
}
