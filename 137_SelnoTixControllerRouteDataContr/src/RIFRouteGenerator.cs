namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// The only route source of a reclearance-in-flight destination: the CFMU routes of the leg.
    /// </summary>
    public class RIFRouteGenerator : CFMURouteFetcher
    {
        public RIFRouteGenerator(CRouteDataController parent) : base(parent)
        {
            FactoryDescription = "Continous Downlink Route (CFMU)";
        }
    }
}
