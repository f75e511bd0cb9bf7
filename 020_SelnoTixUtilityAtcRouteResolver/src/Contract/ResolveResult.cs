/*
 * Defines the outcomes of route resolution: an abstract base with three subtypes. Failure carries
 * only token errors. Partial success carries the resolved route and formatted route text along
 * with the errors. Success carries the route and text alone. The base exposes no members, so
 * callers tell outcomes apart by testing the type.
 */
using System.Collections.Generic;

namespace SelnoTix.Utility.AtcRouteResolver.Contract
{
    public class ResolveFailure : ResolveResult
    {

        public IReadOnlyList<AtcTokenError> Errors { get; }

        public ResolveFailure(IReadOnlyList<AtcTokenError> errors)
        {
            Errors = errors;
        }

    }

    /// <summary>
    /// BuildRouteResult returns this type whenever its error list has at least one entry.
    /// </summary>
    public class ResolvePartialSuccess : ResolveResult
    {

        public IReadOnlyList<RoutePoint> Route { get; }
        
        public string FormattedAtcRoute { get; }
       
        public IReadOnlyList<AtcTokenError> Errors { get; }

        public ResolvePartialSuccess(IReadOnlyList<RoutePoint> route, string formattedAtcRoute, IReadOnlyList<AtcTokenError> errors)
        {
            Route = route;
            FormattedAtcRoute = formattedAtcRoute;
            Errors = errors;
        }
      
    }

    public class ResolveSuccess : ResolveResult
    {
        
        public IReadOnlyList<RoutePoint> Route { get; }


        public string FormattedAtcRoute { get; }

        public ResolveSuccess(IReadOnlyList<RoutePoint> route, string formattedAtcRoute)
        {
            Route = route;
            FormattedAtcRoute = formattedAtcRoute;
        }
    }

    /// <summary>
    /// The protected constructor means instances exist only as one of the subtypes above.
    /// </summary>
    public abstract class ResolveResult
    {
        protected ResolveResult()
        {
        }
    }
}
