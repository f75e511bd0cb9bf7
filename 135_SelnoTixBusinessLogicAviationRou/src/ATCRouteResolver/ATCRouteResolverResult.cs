using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;


namespace SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver
{
    /// <summary>
    /// Plain data holder. ResolvedRoute stays null unless resolution fully succeeded.
    /// </summary>
    public class ATCRouteResolverResult : IATCRouteResolverResult
    {
        
        public bool ResolveSuccess { get; set; }
        public string ResolveError { get; set; }
        public string ATCRoute { get; set; }
        public double RouteDistance { get; set; }
        public ResolvedATCRoute ResolvedRoute { get; set; }
        /// <summary>
        /// The errors of a failed or partly resolved route, as the callers of the manager read them.
        /// </summary>
        public string ATCRouteError { get; set; }

       
    }
}
