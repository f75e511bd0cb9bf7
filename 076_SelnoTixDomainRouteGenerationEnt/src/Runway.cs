/*
 * Describes a runway by its bearing, description, length, width and reference position.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Runway : EntityBase
    {
        public double Bearing { get; set; }

        public string Description { get; set; }

        public Length Length { get; set; }

        public SphericPoint ReferencePosition { get; set; }

        public Length Width { get; set; }
    }
}
