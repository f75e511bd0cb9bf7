/*
 * A plain latitude, longitude and elevation point tagged with a correlation id.
 */
namespace SelnoTix.Domain.BorderIntersection.Entity
{
    public class PathPoint
    {
        public double Lat { get; set; }
        public double Lon { get; set; }
        public double Elevation { get; set; }
        public string CorrelationId { get; set; }
    }
}
