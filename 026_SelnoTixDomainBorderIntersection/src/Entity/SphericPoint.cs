/*
 * A latitude and longitude point whose elevation carries its own unit.
 */
namespace SelnoTix.Domain.BorderIntersection.Entity
{
    public class SphericPoint
    {
        public Length Elevation { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }
}
