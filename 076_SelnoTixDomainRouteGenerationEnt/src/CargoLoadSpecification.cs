/*
 * Models cargo load as a base class holding an off-load flag, plus four subtypes: a single weight,
 * weights per named section, a percentage loaded, or maximum load with no value. The runtime type
 * of the object decides how the cargo is given.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CargoLoadSpecification : EntityBase
    {
        public bool AllowCargoOffLoad { get; set; }
    }

    public class SimpleCargoLoadSpecification : CargoLoadSpecification
    {
        public Weight CargoLoad { get; set; }
    }

    public class SpecificCargoLoadSpecification : CargoLoadSpecification
    {
        public CargoSectionLoad[] SectionLoads { get; set; }
    }

    public class RelativeCargoLoadSpecification : CargoLoadSpecification
    {
        public double PercentLoaded { get; set; }
    }

    /// <summary>
    /// Adds no members; only its type states that cargo is at maximum.
    /// </summary>
    public class MaxCargoLoadSpecification : CargoLoadSpecification
    {
    }

    /// <summary>
    /// One section's cargo weight, keyed by its SectionIdentifier string.
    /// </summary>
    public class CargoSectionLoad : EntityBase
    {
        public Weight CargoLoad { get; set; }

        public string SectionIdentifier { get; set; }
    }
}
