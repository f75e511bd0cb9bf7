/*
 * A point given by latitude and longitude as doubles, plus an elevation Length.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class SphericPoint : EntityBase
    {
        public Length Elevation { get; set; }

        public double Latitude { get; set; }

        public double Longitude { get; set; }
    }
}
