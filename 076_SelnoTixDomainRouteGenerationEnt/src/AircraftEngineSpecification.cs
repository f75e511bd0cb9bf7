/*
 * Describes an aircraft type configuration: its type, engines, default ATC data, performance data,
 * structure template and taxi fuel burn rate per minute, with the time it was last updated.
 */
using System;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftEngineSpecification : EntityBase
    {
        public AircraftType AircraftType { get; set; }
        public AircraftATCInfo DefaultATCData { get; set; }
        public EngineDetails EngineSpecification { get; set; }
        public DateTime LastUpdatedTime { get; set; }
        public AircraftPerformanceData PerformanceData { get; set; }
        public AircraftStructure StructureTemplate { get; set; }

        public Weight TaxiFuelBurnRatePerMinute { get; set; }
    }
}
