/*
 * Computes the Honeywell ECON cost index from a per-liter fuel price and a per-minute aircraft
 * cost, leaving the clamping to the base class.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASConfiguration;

namespace SelnoTix.Domain.ASFlight.Entity.CostIndex
{
    public class HoneywellCostIndexCalculator : CostIndexCalculatorBase
    {
        public HoneywellCostIndexCalculator(IEAircraft aircraft)
            : base(aircraft)
        {
        }

        protected override int FindECONCostIndex(double fuelPriceCentsPerGallon, double aircraftCostPerHour)
        {
            // Cents become dollars by dividing by 100, then a per-liter price through
            // GallonLiterFactor, and the result is then divided by 0.8.
            double fuelPriceUSDPerLiter = fuelPriceCentsPerGallon / 100.0 / EApplication.GenericInstance.ApplicationSettings.GallonLiterFactor / 0.8;            
            // Dividing the hourly cost by 60 gives a per-minute cost, which is set against the
            // per-liter price.
            return (int)System.Math.Round(aircraftCostPerHour / 60.0 / fuelPriceUSDPerLiter, 0);
        }
    }
}
