/*
 * Holds the results calculated for one candidate flight level. Only FlightLevel is set by the
 * constructor; the other values are filled in later.
 */
using System;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel
{
	/// <summary>
	/// Holds the calculated cost, time and fuel values for a single
	/// candidate flight level.
	/// </summary>
	public class OptFlightlevel
	{
        public OptFlightlevel(int flightlevel)
        {
            this.FlightLevel = flightlevel;
        }

        public int FlightLevel { get; set; }
        /// <summary>
        /// OptFlightlevelCollection compares entries by CostValue and ignores values of zero or
        /// less. It fills DifferentialCost from this value.
        /// </summary>
        public double CostValue { get; set; }
        public ASMoney Cost { get; set; }
        public ICurrencyUnit CostCurrencyUnit { get; set; }
        public double WindCorrection { get; set; }
        public TimeSpan Time { get; set; }
        public ASMass Fuel { get; set; }
        public IMassUnit WeightUnit { get; set; }
        public double DifferentialCost { get; set; }
        public bool IsValid { get; set; }
    }
}
