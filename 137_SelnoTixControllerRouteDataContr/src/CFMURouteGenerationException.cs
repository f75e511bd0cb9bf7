using SelnoTix.Domain.ASRoute;
using System;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// Wraps a failure from route generation with a message that describes it.
    /// </summary>
    [Serializable]
    public class CFMURouteGenerationException : SelnoTix.Domain.ASRoute.ASRouteException
    {
        public CFMURouteGenerationException(string msg, Exception ex) : base(ex, msg) { }
    }
}
