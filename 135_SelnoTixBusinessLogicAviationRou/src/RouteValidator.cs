/*
 * ValidateRoute passes the departure and destination codes, the route text and the flight level to
 * the resolver built at construction. It copies the resolver's success flag, error, distance,
 * point count and normalised route into a RouteValidationResult. The nav data used is that of the
 * NavLookupService given to the constructor.
 */
using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using NavLookup;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;

namespace SelnoTix.Business.Logic.Aviation.Route
{
    /// <summary>
    /// Validates an ATC route between two airports by resolving it through the nav look-up
    /// (ATCRouteResolverManager). Used by ASRoute's CompanyRoutesEditorManager.ValidateRoute.
    /// </summary>
    public class RouteValidator : IRouteValidator
    {
        private readonly ATCRouteResolverManager m_Resolver;

        public RouteValidator(NavLookupService navLookupService)
        {
            // One resolver is built per validator and reused by every ValidateRoute call.
            m_Resolver = new ATCRouteResolverManager(navLookupService);
        }

        /// <summary>Validates against the user's nav data valid at the departure time.</summary>
        public RouteValidator(DateTime departureTime, IUser user) : this(new NavLookupService(departureTime, user))
        {
        }

        public IValidationResult ValidateRoute(DateTime departureTime, IUser user, string flightlevel, string depIcaoCode, string destIcaoCode, string atcRoute, bool onlySyntax = true, INAVDataSet navDataSet = null)
        {
            var resolved = m_Resolver.ResolveAtcRoute(depIcaoCode, destIcaoCode, atcRoute, flightlevel);

            // When the resolver returns no resolved route, RoutePointCount falls back to 0 rather
            // than throwing.
            return new RouteValidationResult
            {
                IsValid = resolved.ResolveSuccess,
                ValidationError = resolved.ResolveError,
                RouteDistance = resolved.RouteDistance,
                RoutePointCount = resolved.ResolvedRoute?.Route.Count ?? 0,
                AtcRoute = resolved.ATCRoute
            };
        }
    }

    /// <summary>
    /// A plain data carrier whose properties are all freely settable; ValidateRoute fills all of
    /// them except Points.
    /// </summary>
    public class RouteValidationResult : IValidationResult
    {
        public bool? IsValid { get; set; }
        public IEnumerable<IERoutePoint> Points { get; set; }
        public double RouteDistance { get; set; }
        public int RoutePointCount { get; set; }
        public string ValidationError { get; set; }
        public string AtcRoute { get; set; }
    }
}
