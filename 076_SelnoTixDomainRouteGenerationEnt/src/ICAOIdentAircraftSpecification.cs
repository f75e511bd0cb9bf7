/*
 * Names an aircraft by ICAO ident. It carries a tail number, equipment, fuel and speed bias,
 * mass-and-balance data and preferred data level.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ICAOIdentAircraftSpecification : AircraftSpecification
    {
        public AircraftATCInfo Equipment { get; set; }

        public double FuelBias { get; set; }

        public string ICAOIdent { get; set; }

        public MassAndBalanceConfigurationBase MassAndBalanceData { get; set; }

        public DataLevel PreferedDataLevel { get; set; }

        public double SpeedBias { get; set; }

        public string Tailnumber { get; set; }

        #region Mass and Balance

        /// <summary>
        /// The four mass limits are separate values; no ordering between them is enforced here.
        /// </summary>
        public Weight MaxRampMass { get; set; }

        public Weight MaxTakeOffMass { get; set; }

        public Weight MaxLandingMass { get; set; }

        public Weight MaxZeroFuelMass { get; set; }

        #endregion
    }
}
