using System;

using SelnoTix.Domain.ASRoute;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// Exception for invalid routes that are received
    /// from FastRouting.
    /// </summary>
    public class ASInvalidFastRoutingRouteException : ASRouteException
    {
        /// <summary>
        /// Keeps the underlying failure as the cause so the reason the FastRouting route was
        /// rejected is not lost.
        /// </summary>
        public ASInvalidFastRoutingRouteException(Exception ex, string msg): base(ex, msg)
        {
        }

        public ASInvalidFastRoutingRouteException(string msg) : base(msg)
        {
        }

        public ASInvalidFastRoutingRouteException(Exception ex) : base(ex)
        {
        }
    }
}
