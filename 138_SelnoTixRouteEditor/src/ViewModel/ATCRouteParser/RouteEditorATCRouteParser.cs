/*
 * Resolves a route list item's ATC route text against navigation data and returns the outcome as a
 * result object that always holds the source item. ParseRoute builds a new resolver for each call,
 * on a lookup service for the current UTC time and user. It copies the success flag and, on
 * failure, the resolver's error texts. Exceptions are logged as warnings and become a failed
 * result carrying the exception text, so callers check IsSuccess instead of catching.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver;
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Pressure;
using NavLookup;

namespace SelnoTix.RouteEditor.ViewModel.ATCRouteParser
{
    internal class RouteEditorATCRouteParser
    {
        public static ATCRouteParserResult ParseRoute(IUser user, RouteListViewItem routeListViewItem)
        {
            ATCRouteParserResult atcRouteParserResult = new ATCRouteParserResult(routeListViewItem);

            ATCRouteResolverManager atcRouteResolverManager = new ATCRouteResolverManager(NavLookupService.Instance(DateTime.UtcNow, user));
            SidStarInfo sidStarInfo = new SidStarInfo();
            string route = string.Empty;

            try
            {
                route = routeListViewItem.ATCRoute;

                // The initial flight level is cast to ASFlightLevel to get its numeric level. If
                // that cast or a property read throws, the catch below turns it into a failed
                // result.
                IATCRouteResolverResult atcRouteResolverResult = atcRouteResolverManager.ResolveAtcRoute(
                    routeListViewItem.DepartureAirport,
                    routeListViewItem.DestinationAirport, 
                    route,
                    ((ASFlightLevel)routeListViewItem.InitialFlightlevel).Level,
                    sidStarInfo);

                atcRouteParserResult.IsSuccess = atcRouteResolverResult.ResolveSuccess;

                if(!atcRouteParserResult.IsSuccess)
                {
                    // Both error texts are joined with a newline. ResolvedAtcRoute stays null on
                    // this path.
                    atcRouteParserResult.Error = atcRouteResolverResult.ResolveError + Environment.NewLine + atcRouteResolverResult.ATCRouteError;
                    
                    return atcRouteParserResult;
                }

                atcRouteParserResult.ResolvedAtcRoute = atcRouteResolverResult.ResolvedRoute;
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(typeof(RouteEditorATCRouteParser)).Warning("GetWaypointListFromATCRoute", e);
                atcRouteParserResult.IsSuccess = false;
                atcRouteParserResult.Error = e.ToString();
            }

            return atcRouteParserResult;
        }
    }

    /// <summary>
    /// Outcome of one parse. ResolvedAtcRoute is set only on success, and Error only on failure.
    /// </summary>
    internal class ATCRouteParserResult
    {
        public RouteListViewItem RouteListViewItem { get; }

        public ATCRouteParserResult(RouteListViewItem routeListViewItem)
        {
            RouteListViewItem = routeListViewItem;
        }
        
        public bool IsSuccess { get; set; }
        public ResolvedATCRoute ResolvedAtcRoute { get; set; }
        public string Error { get; set; }
    }
}
