/*
 * Models a passenger load in one of two forms: a count with a total weight, or separate counts of
 * children, females, infants and males. The runtime subtype shows which form is used.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class PaxLoad : EntityBase
    {
    }

    public class UnspecifiedPaxTypeLoad : PaxLoad
    {
        public int NumberOfPax { get; set; }

        public Weight TotalWeight { get; set; }
    }

    public class SpecifiedPaxTypeLoad : PaxLoad
    {
        public int NumberOfChildren { get; set; }

        public int NumberOfFemales { get; set; }

        public int NumberOfInfants { get; set; }

        public int NumberOfMales { get; set; }
    }
}
