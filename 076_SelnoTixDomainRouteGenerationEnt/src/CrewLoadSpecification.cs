/*
 * Models crew load as a base type with two subtypes. The simple one gives the captain's name,
 * total crew weight and crew count; the specific one adds no members of its own.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class CrewLoadSpecification : EntityBase
    {
    }

    public class SimpleCrewSpecification : CrewLoadSpecification
    {
        public string NameOfCaptain { get; set; }

        public Weight TotalCrewWeight { get; set; }

        public int TotalNumberOfCrew { get; set; }
    }

    public class SpecificCrewLoadSpecification : CrewLoadSpecification
    {
    }
}
