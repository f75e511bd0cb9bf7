/*
 * Default weights per passenger category (adult, male, female, child, infant) and luggage weight
 * per passenger, all as Weight values.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class DefaultWeightParameters : EntityBase
    {
        public Weight LuggagePerPax { get; set; }
        public Weight PaxAdultWeight { get; set; }
        public Weight PaxChildWeight { get; set; }
        public Weight PaxFemaleWeight { get; set; }
        public Weight PaxInfantWeight { get; set; }
        public Weight PaxMaleWeight { get; set; }
    }
}
