/*
 * Base series keyed by a Weight. KnownType registers the climb/descent, holding and cruise series,
 * so they can be serialized through this type.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(ClimbDescendDataSeries))]
    [KnownType(typeof(HoldingDataSeries))]
    [KnownType(typeof(CruisePerformanceDataSeries))]

    public class PerformanceDataSeries : EntityBase
    {
        public Weight Weight { get; set; }
    }
}
