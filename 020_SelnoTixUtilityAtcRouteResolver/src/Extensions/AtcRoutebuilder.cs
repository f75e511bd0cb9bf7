/*
 * Wraps resolved points and formatted route text into a result: partial success when errors exist,
 * otherwise success.
 */
using System.Collections.Generic;
using SelnoTix.Utility.AtcRouteResolver.Contract;

namespace SelnoTix.Utility.AtcRouteResolver.Extensions
{
    static class AtcRouteBuilder
    {
        public static ResolveResult BuildRouteResult(this List<RoutePoint> points, string formattedAtcRoute,
            List<AtcTokenError> errorList)

        {
            // A null list makes the ?. comparison false, so null and empty lists both yield
            // ResolveSuccess. The points list is handed over as is.
            if (errorList?.Count > 0)
            {
                return new ResolvePartialSuccess(points, formattedAtcRoute, errorList);
            }

            return new ResolveSuccess(points, formattedAtcRoute);
        }
    }
}
