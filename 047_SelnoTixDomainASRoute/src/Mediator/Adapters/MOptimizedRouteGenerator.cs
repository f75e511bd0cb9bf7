/*
 * Fetches the optimized route for a flight from the crew-briefing web service and turns it into a
 * stored-route record. FindRoutes opens the service client, asks for the route by user and
 * crew-briefing id, and passes any non-null answer to ConvertRoute, so the returned list holds
 * zero or one route. ConvertRoute takes the airports from the flight specification, and the flight
 * level and the cleaned route text from the returned ATC string.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.StoredRoutesFoundation;
using System.Collections.Generic;
using OptimizedRouteType = SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference.OptimizedRoute;
using static SelnoTix.Business.Logic.Aviation.Route.Parsing;
using System.Globalization;

namespace SelnoTix.Domain.ASRoute.Mediator.Adapters
{
    public class MOptimizedRouteGenerator
    {
        public List<clsStoredRoute> FindRoutes(IEFlightSpecification flightSpec)
        {
            var routes = new List<clsStoredRoute>();
            // The client is disposed when the block ends, including on the early return below.
            using (var pps = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
            {
                var result = pps.GetOptimizedRoute(flightSpec.User, flightSpec.CrewBriefingId);
                if (result == null)
                {
                    // No optimized route gives an empty list, not null.
                    return routes;
                }
                routes.Add(ConvertRoute(result, flightSpec));
            }   
            return routes;
        }

        private clsStoredRoute ConvertRoute(OptimizedRouteType optimizedRoute, IEFlightSpecification flightSpec)
        {
            var storedRoute = new clsStoredRoute();
            if (optimizedRoute == null)
            {
                return null;
            }
            storedRoute.Adep = flightSpec.DepartureAirport.Identifier;
            storedRoute.Dest = flightSpec.DestinationAirport.Identifier;
            // When the ATC string starts with a flight level that level wins; otherwise the
            // planned level is formatted with the invariant culture, e.g. 350 becomes "350".
            var intialAtcRouteFlightlevel = GetInitialFlightlevelFromATCString(optimizedRoute.ATCRoute);
            storedRoute.FL = (string.IsNullOrEmpty(intialAtcRouteFlightlevel)) ? flightSpec.Flightlevel.ToString(CultureInfo.InvariantCulture) : intialAtcRouteFlightlevel;
            // The leading speed/level group is stripped so Route holds only the path, then the
            // Parsing helper removes line breaks from it.
            storedRoute.Route = RemoveSpeedFlightlevelFromStartOfAtcString(optimizedRoute.ATCRoute);
            storedRoute.Route = SelnoTix.Business.Logic.Aviation.Route.Parsing.RemoveCRLFFromATCString(storedRoute.Route);
            storedRoute.OptimizedRouteId = optimizedRoute.Id;
            return storedRoute;
        }

        /// <summary>
        /// Replaces CRLF with a space.
        /// </summary>
        private string RemoveCRLFFromATCString(string atcString)
        {
            var strATC = atcString;
            // Null or empty input gives an empty string, never null.
            if (string.IsNullOrEmpty(strATC))
            {
                return string.Empty;
            }
            strATC = strATC.Replace("\n", " ");
            strATC = strATC.Replace("\r\n", " ");
            strATC = strATC.Replace("  ", " ");
            strATC = strATC.Replace("   ", " ");
            return strATC.Trim();
        }

    }
}
