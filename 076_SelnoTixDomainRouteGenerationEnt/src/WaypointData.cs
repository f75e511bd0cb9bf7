/*
 * Describes one waypoint of a procedure path: id, name, FIR, GridMORA, latitude, longitude,
 * variation and frequency. All of these are plain strings or doubles with no unit types.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class WaypointData : EntityBase
    {
        public string WaypointId { get; set; }

        public string WaypointName { get; set; }

        public string FIR { get; set; }

        public double GridMORA { get; set; }

        public double Latitude { get; set; }

        public double Longitude { get; set; }

        public double Variation { get; set; }

        public double WaypointFrequency { get; set; }
    }
}
