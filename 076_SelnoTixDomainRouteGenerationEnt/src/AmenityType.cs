/*
 * Lists the groups into which an airport listing's Amenity entries fall.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum AmenityType
    {
        FuelTypes,
        RentalCars,
        PilotServices,
        AircraftServices,
        AviationCards,
        FuelBrands,
        Communications,
        CreditCards
    }
}
