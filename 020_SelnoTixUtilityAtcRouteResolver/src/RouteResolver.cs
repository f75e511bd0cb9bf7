/*
 * Public entry point that builds the full handler set over one navigation lookup service and
 * forwards every ResolveAtcRoute overload to a single internal resolver. The point handler is
 * given the airway handler, and one speed/altitude handler instance is shared between the
 * resolver's tokenizer and the final route handler. Overloads that omit the initial level or speed
 * pass an empty string, and those that omit SID/STAR information pass a new SidStarInfo.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;

namespace SelnoTix.Utility.AtcRouteResolver
{
    public class RouteResolver : IRouteResolver
    {
        /// <summary>
        /// Empty defaults mean no initial level or speed unless the route's first token supplies
        /// them.
        /// </summary>
        private const string DEFAULT_FLIGHT_LEVEL = "";
        private const string DEFAULT_SPEED = "";

        private readonly AtcRouteResolver atcRouteResolver;

        public RouteResolver(INavLookupService navLookupService)
        {
            // Created first because the point handler is built on top of it.
            var airwayHandler = new AtcElementHandlerAirway(navLookupService);
            var speedAltHandler = new AtcElementHandlerSpeedAltitude();
            var sidHandler = new AtcElementHandlerSid(navLookupService);
            var starHandler = new AtcElementHandlerStar(navLookupService);
            var pointHandler = new AtcElementHandlerPoint(navLookupService, airwayHandler);
            var dctHandler = new AtcElementHandlerDct(navLookupService);
            var natHandler = new AtcElementHandlerNatTrack(navLookupService);
            var flightRuleHandler = new AtcElementHandlerFlightRule();
            var stayHandler = new AtcElementHandlerStay();
            // Uses the same speed/altitude handler instance as the resolver, so suffixes are
            // parsed identically while tokenizing and while composing the final route.
            var finalRouteHandler = new FinalRouteHandler(speedAltHandler);
            var profileChecker = new AtcProfileChecker();

            atcRouteResolver = new AtcRouteResolver(
                navLookupService, 
                speedAltHandler, 
                sidHandler, 
                starHandler, 
                airwayHandler,
                pointHandler, 
                dctHandler, 
                natHandler, 
                flightRuleHandler, 
                stayHandler,
                finalRouteHandler, 
                profileChecker);
        }

        /// <summary>
        /// Overloads without SID/STAR information pass a new SidStarInfo rather than null.
        /// </summary>
        public ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute)
            => atcRouteResolver.ResolveAtcRoute(dep, dest, atcRoute, DEFAULT_FLIGHT_LEVEL, DEFAULT_SPEED, new SidStarInfo());

        public ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, SidStarInfo sidstar)
            => atcRouteResolver.ResolveAtcRoute(dep, dest, atcRoute, DEFAULT_FLIGHT_LEVEL, DEFAULT_SPEED, sidstar);

        public ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, string initialFlightlevel)
            => atcRouteResolver.ResolveAtcRoute(dep, dest, atcRoute, initialFlightlevel, DEFAULT_SPEED, new SidStarInfo());

        public ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, string initialFlightlevel, SidStarInfo sidstar)
            => atcRouteResolver.ResolveAtcRoute(dep, dest, atcRoute, initialFlightlevel, DEFAULT_SPEED, sidstar);

        public ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, string initialFlightlevel, string initialSpeed)
            => atcRouteResolver.ResolveAtcRoute(dep, dest, atcRoute, initialFlightlevel, initialSpeed, new SidStarInfo());

        public ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, string initialFlightlevel, string initialSpeed, SidStarInfo sidstar)
            => atcRouteResolver.ResolveAtcRoute(dep, dest, atcRoute, initialFlightlevel, initialSpeed, sidstar);
    }
}
