/*
 * Describes one airframe, identified by TailNumber. It combines the airframe's ATC equipment, its
 * own performance data, structure, type-level configuration, certifications and fuel and speed
 * bias factors, with the time it was last updated.
 */
using System;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Aircraft : EntityBase
    {
        public AircraftATCInfo ATCData { get; set; }
        public AircraftPerformanceData AircraftSpecificPerformanceData { get; set; }
        public AircraftStructure AircraftStructure { get; set; }

        /// <summary>
        /// Despite its name, this holds an AircraftEngineSpecification, the type-level record with
        /// default ATC data, performance data and structure template.
        /// </summary>
        public AircraftEngineSpecification AircraftTypeConfiguration { get; set; }
        public AircraftCertification[] Certifications { get; set; }
        /// <summary>
        /// FuelBias and SpeedBias are doubles that start at zero, with no range check here.
        /// </summary>
        public double FuelBias { get; set; }
        public DateTime LastUpdatedTime { get; set; }
        public AircraftRuleSet RuleSet { get; set; }
        public double SpeedBias { get; set; }
        public string TailNumber { get; set; }
    }
}
