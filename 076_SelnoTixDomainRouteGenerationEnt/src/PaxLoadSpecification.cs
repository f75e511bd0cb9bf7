/*
 * Gives the passenger load either as one PaxLoad or per named section, and both forms share an
 * auto-luggage flag. Each section pairs a SectionIdentifier string with its own PaxLoad, which may
 * be either PaxLoad subtype.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class PaxLoadSpecification : EntityBase
    {
        public bool EnableAutoLuggage { get; set; }
    }

    public class SimplePaxLoadSpecification : PaxLoadSpecification
    {
        public PaxLoad PaxLoad { get; set; }
    }

    public class SectionBasedPaxLoadSpecification : PaxLoadSpecification
    {
        public PaxSectionLoad[] SectionLoads { get; set; }
    }

    public class PaxSectionLoad : EntityBase
    {
        public PaxLoad PaxLoad { get; set; }

        public string SectionIdentifier { get; set; }
    }
}
