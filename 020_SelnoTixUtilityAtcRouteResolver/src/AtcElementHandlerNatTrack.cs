/*
 * Recognises NAT track tokens by pattern and checks their surroundings. The placement rules match
 * those for airways: the token may not come first, come straight after the initial speed/level
 * element, or come last, and it must follow a point or a flight rule. In addition, the next ident
 * must have the form of a point. On success the token is marked as a Track and only it is
 * consumed. The graph is not changed, so the following point is handled as its own element. Other
 * idents return the fresh result untouched.
 */
using System.Text.RegularExpressions;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class AtcElementHandlerNatTrack : AtcElementHandlerBase, IAtcElementHandlerNatTrack
    {
        /// <summary>
        /// Matches "NAT" plus exactly one letter, in any case: "NATA" and "natb" match, but "NAT"
        /// and "NATAB" do not.
        /// </summary>
        private static readonly Regex rexNatTrack = new Regex(@"^NAT[A-Z]$", RegexOptions.Compiled | RegexOptions.IgnoreCase);

        private readonly INavLookupService navLookupService;


        public AtcElementHandlerNatTrack(INavLookupService navLookupService)
        {
            this.navLookupService = navLookupService;
        }

        public ElementHandlingResult Handle(AtcElement current, Graph<RoutePoint> graph)
        {
            var result = new ElementHandlingResult();
            if (current == null)
            {
                result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError("<UNK>", "Current element in the ATC plan is not expected to be unassigned."));
                return result;
            }

            if (rexNatTrack.IsMatch(current.Ident))
            {
                var previous = current.Previous;
                var next = current.Next;
                // A track right after the initial speed/level element counts as the start of the
                // route.
                if (previous == null || previous.Type == AtcElementType.InitialSpeedAltitude)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "An ATC route cannot start with a NAT track identifier."));
                    return result;
                }

                if (next == null)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "An ATC route cannot end with a NAT track identifier."));
                    return result;
                }

                if (previous.Type != AtcElementType.Point && previous.Type != AtcElementType.Rule)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "A NAT track identifier " + current.Ident + " must follow a point or a flight rule, " + previous.Ident + " is neither."));
                    return result;
                }

                // This test checks only the form of the next ident, not whether the navigation
                // data knows it.
                if (!AtcElementHandlerPoint.IsMatchForPointIdentifier(next.Ident))
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "A NAT track identifier must be followed by a point, " + next.Ident + " is not."));
                    return result;
                }

                // A source longer than the ident means a speed/level suffix is attached to the
                // track token, and that is rejected.
                if (current.Source.Length > current.Ident.Length)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "Speed/level change is not allowed on the NAT track element: " + current.Source + "."));
                    return result;
                }

                current.Type = AtcElementType.Track;
                ++result.OffsetToNextElement;
                result.Status = HandlingStatus.FullySuccessful;
                return result;
            }

            return result;
        }
    }
}
