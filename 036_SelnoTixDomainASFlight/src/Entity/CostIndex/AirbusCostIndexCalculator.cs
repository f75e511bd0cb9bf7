/*
 * Computes the Airbus ECON cost index as the hourly aircraft cost divided by the fuel price per
 * pound, rounded to an integer; the base class then clamps it to the aircraft type's range.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASConfiguration;

namespace SelnoTix.Domain.ASFlight.Entity.CostIndex
{
    public class AirbusCostIndexCalculator : CostIndexCalculatorBase
    {
        public AirbusCostIndexCalculator(IEAircraft aircraft)
            : base(aircraft)
        {
        }

        protected override int FindECONCostIndex(double fuelPriceCentsPerGallon, double aircraftCostPerHour)
        {
            // Dividing the per-gallon price by the configured density in lbs per US gallon gives a
            // per-pound price; for example, 300 with a density of 6.7 gives about 44.78, and 3000
            // per hour then rounds to 67.
            double fuelPriceDollarsPerLb = fuelPriceCentsPerGallon / EApplication.GenericInstance.ApplicationSettings.JetFuelDensityLbsPerUsGallon;           
            return (int)System.Math.Round(aircraftCostPerHour / fuelPriceDollarsPerLb, 0);                          
        }
    }
}
