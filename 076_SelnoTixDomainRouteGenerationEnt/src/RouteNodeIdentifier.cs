/*
 * Identifies a route point by its designator and identifier strings, its location and the FIR it
 * lies in.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class RouteNodeIdentifier : EntityBase
    {
        public string Designator { get; set; }

        public string Identifier { get; set; }

        public SphericPoint Location { get; set; }

        public FIR NodeFIR { get; set; }
    }
}
