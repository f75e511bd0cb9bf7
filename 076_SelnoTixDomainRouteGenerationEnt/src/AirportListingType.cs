/*
 * Lists the kinds of airport service listing; FuelOnly is 0 and therefore the default value.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum AirportListingType
    {
        FuelOnly,
        Caterer,
        Avionics,
        Store,
        FBO,
        Detailer,
        Handler,
        Maintenance,
        RentalCar,
        Limo,
        Charter
    }
}
