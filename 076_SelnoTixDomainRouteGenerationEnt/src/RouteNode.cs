/*
 * Describes one node on a route path: its identifier and type, accumulated distance, estimated
 * flight data, FIR name, frequency, magnetic variation and allowed flight level range.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class RouteNode : EntityBase
    {
        public Length AccumulatedDistance { get; set; }

        public FlightData EstimatedFlightData { get; set; }

        /// <summary>
        /// A plain string here, unlike RouteNodeIdentifier.NodeFIR, which holds a FIR object.
        /// </summary>
        public string FIR { get; set; }

        public double Frequency { get; set; }

        public double MagneticVarians { get; set; }

        public int MaxFlightLevel { get; set; }

        public int MinFlightLevel { get; set; }

        public RouteNodeIdentifier NodeIdentifier { get; set; }

        public RouteNodeType RouteNodeType { get; set; }
    }
}
