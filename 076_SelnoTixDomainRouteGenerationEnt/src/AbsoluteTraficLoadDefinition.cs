/*
 * A traffic load definition that gives the load as one fixed Weight value.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AbsoluteTraficLoadDefinition : AircraftTraficLoadDefinition
    {
        public Weight TraficLoad { get; set; }
    }
}
