/*
 * Root of the mass-and-balance hierarchy, holding an integer Id. KnownType lists the referenced,
 * base, simple, compartment-based and unspecified variants, so any of them can serialize through
 * this type.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(ReferencedMassAndBalanceConfiguration))]
    [KnownType(typeof(MassAndBalanceConfigurationBase))]
    [KnownType(typeof(SimpleMassAndBalanceConfiguration))]
    [KnownType(typeof(CompartmentBasedMassAndBalanceConfiguration))]
    [KnownType(typeof(UnspecifiedMassAndBalance))]
    public class MassAndBalanceConfiguration: EntityBase
    {
        public int Id { get; set; }
    }
}
