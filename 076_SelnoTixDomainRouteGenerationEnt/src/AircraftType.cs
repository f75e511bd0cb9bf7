/*
 * Identifies an aircraft type by ICAO designator, name and integer ID, with its wake turbulence
 * category and fuel type.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftType : EntityBase
    {
        public string AircraftICAOId { get; set; }
        public string AircraftTypeName { get; set; }
        public int ID { get; set; }
        public ATCWakeTurbulanceCategory WakeTurbulanceCategory { get; set; }
        public AircraftFuelType FuelType { get; set; }
    }
}
