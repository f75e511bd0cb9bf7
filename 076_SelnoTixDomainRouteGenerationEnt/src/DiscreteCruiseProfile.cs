/*
 * Cruise profile as data series plus weight limits tied to ISA conditions. ETOPSCruiseProfile
 * extends it and is registered through KnownType.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(ETOPSCruiseProfile))]
    public class DiscreteCruiseProfile : CruiseProfile
    {
        public CruisePerformanceDataSeries[] CruisePerformanceDataSet { get; set; }
        public WeightLimitation[] WeightLimitations { get; set; }
    }
}
