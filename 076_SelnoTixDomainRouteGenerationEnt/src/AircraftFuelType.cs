/*
 * Lists the two fuel kinds an aircraft may burn; Jet is 0 and therefore the default.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum AircraftFuelType
    {
        Jet,
        AvgGas
    }
}
