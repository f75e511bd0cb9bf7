/*
 * Holds the estimated flight state at one route node: accumulated distance, CALVELIA distance and
 * time, flight level, ground and true air speed, magnetic and true headings and tracks, and the
 * FlightState phase. RouteNode.EstimatedFlightData holds one.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class FlightData : EntityBase
    {
        public Length AccumulatedDistane { get; set; }

        public Length AccumulatedCALVELIA { get; set; }

        public Time AccumulatedTime { get; set; }
        
        public double FlightLevel { get; set; }
        
        public double GroundSpeed { get; set; }

        public double MagneticHeading { get; set; }

        public double MagneticTrack { get; set; }
        
        public FlightState State { get; set; }

        public double TrueAirSpeed { get; set; }

        public double TrueHeading { get; set; }

        public double TrueTrack { get; set; }
    }
}
