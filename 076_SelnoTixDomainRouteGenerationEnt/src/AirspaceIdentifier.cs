/*
 * Names an airspace by a code string; RouteSpecification and PathOptions use it to list FIRs to
 * avoid.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AirspaceIdentifier : EntityBase
    {
        public string Code { get; set; }
    }
}
