/*
 * Wraps a RouteSpecification together with an AutoValidate flag to form a route request.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class RouteRequest : EntityBase
    {
        public bool AutoValidate { get; set; }
        
        public RouteSpecification RouteSpecification { get; set; }
    }
}
