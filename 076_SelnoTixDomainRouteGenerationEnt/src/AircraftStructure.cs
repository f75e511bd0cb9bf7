/*
 * Holds one aircraft structure: four maximum masses, the fuel tank definition, mass-and-balance
 * configurations, oxygen capacity and the arm envelope.
 */
using System;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftStructure : EntityBase
    {
        public Weight MaxRampMass { get; set; }
        public Weight MaxTakeOffMass { get; set; }
        public Weight MaxZeroFuelMass { get; set; }
        public FuelTankDefinition FuelTankDefinition { get; set; }
        public MassAndBalanceConfiguration[] Configurations { get; set; }
        public Weight MaxLandingMass { get; set; }
        /// <summary>
        /// OxygenPaxHours is nullable, so null means no value was given, which is not the same as
        /// zero.
        /// </summary>
        public Double? OxygenPaxHours { get; set; }
        public AircraftEnvelope Envelope { get; set; }

    }
}
