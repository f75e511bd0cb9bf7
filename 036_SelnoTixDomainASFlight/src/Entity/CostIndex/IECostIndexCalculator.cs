/*
 * Contract that computes an integer ECON cost index from a fuel price in cents per gallon and an
 * hourly aircraft cost.
 */
namespace SelnoTix.Domain.ASFlight.Entity.CostIndex
{
    public interface IECostIndexCalculator
    {
        int CalculateECONCostIndex(double fuelPriceCentsPerGallon, double aircraftCostPerHour);
    }
}
