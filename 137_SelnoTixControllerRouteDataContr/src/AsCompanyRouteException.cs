/*
 * Wraps an inner exception in the route exception base type.
 */
using System;

namespace SelnoTix.Controller.RouteDataController
{
    [Serializable]
    public class AsCompanyRouteException : SelnoTix.Domain.ASRoute.ASRouteException
    {
        public AsCompanyRouteException(Exception ex) : base(ex) { }

    }
}
