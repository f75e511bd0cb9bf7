/*
 * Adds dry mass and a name for the simple, compartment-based and unspecified variants.
 * ReferencedMassAndBalanceConfiguration derives from the root instead and has neither.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(SimpleMassAndBalanceConfiguration))]
    [KnownType(typeof(CompartmentBasedMassAndBalanceConfiguration))]
    [KnownType(typeof(UnspecifiedMassAndBalance))]

    public class MassAndBalanceConfigurationBase : MassAndBalanceConfiguration
    {
        public Weight DryMass { get; set; }

        public string Name { get; set; }
    }
}
