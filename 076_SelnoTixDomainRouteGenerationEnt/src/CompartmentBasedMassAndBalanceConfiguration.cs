/*
 * Mass-and-balance configuration built from passenger, cargo and crew compartment arrays, a dry
 * arm and default weights, next to the inherited dry mass and name.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CompartmentBasedMassAndBalanceConfiguration : MassAndBalanceConfigurationBase
    {
        public double DryArm { get; set; }
        public PassengerCompartment[] PassengerCompartments { get; set; }
        public CargoCompartment[] CargoCompartments { get; set; }
        public CrewCompartment[] CrewCompartments { get; set; }
        public DefaultWeightParameters DefaultWeightParameters { get; set; }
    }
}
