/*
 * Names an aircraft by model and variant. It carries values for equipment, fuel and speed bias,
 * mass-and-balance data, preferred data level, tail number and the relax-matching flag, plus four
 * maximum masses.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AircraftTypeConfigurationSpecification : AircraftSpecification
    {
        public AircraftATCInfo Equipment { get; set; }

        public double FuelBias { get; set; }

        public MassAndBalanceConfigurationBase MassAndBalanceData { get; set; }

        public string ModelName { get; set; }

        public DataLevel PreferedDataLevel { get; set; }

        public double SpeedBias { get; set; }

        public string Tailnumber { get; set; }

        public bool UsedRelaxMatching { get; set; }

        public string VariantName { get; set; }

        #region Mass and Balalnce

        /// <summary>
        /// These four limits repeat those in AircraftStructure. Nothing links them or orders them,
        /// so, for example, a MaxTakeOffMass above MaxRampMass is accepted.
        /// </summary>
        public Weight MaxRampMass { get; set; }

        public Weight MaxTakeOffMass { get; set; }

        public Weight MaxLandingMass { get; set; }

        public Weight MaxZeroFuelMass { get; set; }

        #endregion
    }
}
