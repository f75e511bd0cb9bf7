/*
 * Mass-and-balance given only as limits (maximum cargo weight, maximum crew, maximum passengers),
 * without compartments or arms.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class SimpleMassAndBalanceConfiguration : MassAndBalanceConfigurationBase
    {
        public Weight MaxCargoWeight { get; set; }

        public int MaxCrew { get; set; }

        public int MaxPax { get; set; }
    }

}
