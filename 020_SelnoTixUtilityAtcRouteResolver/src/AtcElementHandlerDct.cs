/*
 * Recognises the literal "DCT" token, checks its neighbours, and marks it as a DCT element that
 * consumes only itself. The graph is not changed. The following point is left for whatever handles
 * that element. Any other ident returns the fresh result untouched.
 */
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class AtcElementHandlerDct : AtcElementHandlerBase, IAtcElementHandlerDct
    {
        private readonly INavLookupService navLookupService;


        public AtcElementHandlerDct(INavLookupService navLookupService)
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

            if (current.Ident == "DCT")
            {
                var previous = current.Previous;
                var next = current.Next;
                // Unlike airways and NAT tracks, a missing previous or next element is allowed
                // here. A DCT may start or end the route, and only neighbours that are present are
                // checked.
                if (previous != null && (previous.Type != AtcElementType.Point && previous.Type != AtcElementType.Rule))
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "A DCT identifier must follow a point or a flight rule, " + previous.Ident + " is neither."));
                    return result;
                }
                // This test only checks the form of the next ident through
                // IsMatchForPointIdentifier. No navigation lookup is made, so an unknown but
                // well-formed name passes here.
                if (next != null && !AtcElementHandlerPoint.IsMatchForPointIdentifier(next.Ident))
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "A DCT identifier must be followed by a point, " + next.Ident + " is not."));
                    return result;
                }

                // A source longer than the ident means a speed/level suffix was attached, for
                // example "DCT/N0450F350", and that is rejected.
                if (current.Source.Length > current.Ident.Length)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "Speed/level change is not allowed on the DCT identifier: " + current.Source + "."));
                    return result;
                }

                current.Type = AtcElementType.DCT;
                // The offset is one, so the following point is read as its own element.
                ++result.OffsetToNextElement;
                result.Status = HandlingStatus.FullySuccessful;
                return result;
            }

            return result;
        }
    }
}
