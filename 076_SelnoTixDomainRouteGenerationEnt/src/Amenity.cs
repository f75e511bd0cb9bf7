/*
 * One amenity of an airport listing: its AmenityType and a free text description.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Amenity : EntityBase
    {
        public string Description { get; set; }

        public AmenityType Type { get; set; }
    }
}
