/*
 * Base data point holding the ISA conditions. KnownType registers cruise, holding and
 * climb/descent points, so they can be serialized through this type.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(CruisePerformanceDataPoint))]
    [KnownType(typeof(HoldingDataPoint))]
    [KnownType(typeof(ClimbDescendDataPoint))]

    public class PerformanceDataPoint : EntityBase
    {
        public ISAPoint ISAPoint { get; set; }
    }
}
