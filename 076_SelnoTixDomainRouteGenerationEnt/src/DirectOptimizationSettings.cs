/*
 * Controls which kinds of direct legs route generation may use, through four independent flags,
 * plus an AirwayAffinity weighting stored as a double. RouteSpecification holds it as
 * DirectOpimitization.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class DirectOptimizationSettings : EntityBase
    {
        public double AirwayAffinity { get; set; }
        
        public bool UseAirfieldDirects { get; set; }

        public bool UseEnrouteArrivalDirects { get; set; }

        public bool UseEnrouteDepartureDirects { get; set; }
        
        public bool UseEnrouteDirects { get; set; }
    }
}
