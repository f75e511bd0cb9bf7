/*
 * Computes the Boeing ECON cost index with the same formula as the Airbus calculator: hourly cost
 * over fuel price per pound, rounded to the nearest integer, then clamped by the base class.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASConfiguration;

namespace SelnoTix.Domain.ASFlight.Entity.CostIndex
{
    public class BoeingCostIndexCalculator : CostIndexCalculatorBase
    {
        public BoeingCostIndexCalculator(IEAircraft aircraft)
            : base(aircraft)
        {
        }

        protected override int FindECONCostIndex(double fuelPriceCentsPerGallon, double aircraftCostPerHour)
        {
            double fuelPriceDollarsPerLb = fuelPriceCentsPerGallon / EApplication.GenericInstance.ApplicationSettings.JetFuelDensityLbsPerUsGallon;
            // Math.Round with zero digits rounds halves to even, so a quotient of 42.5 gives 42
            // and 43.5 gives 44.
            return (int)System.Math.Round(aircraftCostPerHour / fuelPriceDollarsPerLb, 0);
        }
    }
}
