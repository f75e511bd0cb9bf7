/*
 * Models route points with a coordinate, distance from start, fraction and node type. Subclasses
 * add an FIR and airspace for start and end points, entry and exit airspaces for border crossings,
 * and country, FIR, id and next-segment data for input points.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.BorderIntersection.Entity
{
    /// <summary>
    /// KnownType lets a data contract serializer accept these three subclasses where an
    /// IntersectionPoint is declared.
    /// </summary>
    [KnownType(typeof(StartEndPoint))]
    [KnownType(typeof(BorderIntersectionPoint))]
    [KnownType(typeof(InputPoint))]
    public class IntersectionPoint
    {
        public SphericPoint Coordinate { get; set; }
        public double DistanceFromStart { get; set; }
        public double Fraction { get; set; }
        public IntersectionNodeType IntersectionNodeType { get; set; }
    }

    public class StartEndPoint : IntersectionPoint
    {
        public string FIR { get; set; }
        public Airspace InAirspace { get; set; }
    }

    public class BorderIntersectionPoint : IntersectionPoint
    {
        public Airspace Entry { get; set; }
        public Airspace Exit { get; set; }
    }

    public class InputPoint : IntersectionPoint
    {
        public string CountryCode { get; set; }
        public string CountryName { get; set; }
        public string FIR { get; set; }
        public string Id { get; set; }
        public string SegmentToNextPoint { get; set; }
    }
}
