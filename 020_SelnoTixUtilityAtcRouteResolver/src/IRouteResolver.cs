/*
 * The public entry point for resolving ATC route text between a departure and a destination into a
 * ResolveResult. Overloads add an initial flight level, an initial speed and SID and STAR choices
 * in various combinations.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;

namespace SelnoTix.Utility.AtcRouteResolver
{
    public interface IRouteResolver
    {
        ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, SidStarInfo sidstar);

        ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute);

        ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, string initialFlightlevel,
            SidStarInfo sidstar);

        ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, string initialFlightlevel,
            string initialSpeed, SidStarInfo sidstar);

        ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, string initialFlightlevel);

        /// <summary>
        /// Every overload returns the abstract ResolveResult, so callers must check for the
        /// failure, partial success or success subtype.
        /// </summary>
        ResolveResult ResolveAtcRoute(string dep, string dest, string atcRoute, string initialFlightlevel,
            string initialSpeed);
    }
}
