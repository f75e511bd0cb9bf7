/*
 * Recognises STAY elements of the form STAYd/hhmm that follow a point or flight rule. It records
 * the STAY text on the route points at the graph's extend frontier rather than adding new points.
 * IsStay is the same format test, which the SID and STAR handlers use to exclude STAY tokens from
 * their fallbacks.
 */
using SelnoTix.Utility.AtcRouteResolver.Models;
using System;
using System.Text.RegularExpressions;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class AtcElementHandlerStay : AtcElementHandlerBase, IAtcElementHandlerStay, IAtcElementHandlerCommon
    {
        // STAYd/hhmm – stay at present position for dddd minutes, subsequent handling at hh:mm; d is a single-digit designator for multiple events, e.g. STAY2/1845.

        private static readonly Regex rexStay = new Regex(@"^STAY[0-9]/[0-9]{4}$", RegexOptions.Compiled | RegexOptions.IgnoreCase);

        public ElementHandlingResult Handle(AtcElement current, Graph.Graph<Contract.RoutePoint> graph)
        {
            ElementHandlingResult result = new ElementHandlingResult();
            if (current == null)
                return AdjustResult(result, HandlingStatus.Failed, new Contract.AtcTokenError("<UNK>", "Current element in the ATC plan is not expected to be unassigned."));

            // Only tokens starting with uppercase STAY are claimed, since StartsWith is
            // case-sensitive while the format regex ignores case; other tokens get the default
            // result.
            if (current.Ident.StartsWith("STAY"))
            {
                AtcElement prev = current.Previous;
                if (prev == null)
                    return AdjustResult(result, HandlingStatus.Failed, new Contract.AtcTokenError(current.Ident, "An ATC route cannot start with a STAY element."));

                if (!rexStay.IsMatch(current.Ident))
                    return AdjustResult(result, HandlingStatus.Failed, new Contract.AtcTokenError(current.Ident, "Incorrect STAY format in " + current.Source + ". Expecting 'STAYd/dddd'."));
                if (prev.Type != AtcElementType.Point && prev.Type != AtcElementType.Rule)
                    return AdjustResult(result, HandlingStatus.Failed, new Contract.AtcTokenError(current.Ident, "STAY must follow a point or a flight rule, " + prev.Ident + " is neither."));
                // A Source longer than the Ident means the raw token carried extra text beyond the
                // STAY itself, such as a speed/level group.
                if (current.Source.Length > current.Ident.Length)
                    return AdjustResult(result, HandlingStatus.Failed, new Contract.AtcTokenError(current.Ident, "Speed/level change is not allowed on the STAY element: " + current.Source + "."));

                // The STAY is attached to existing points, and the element counts as one consumed
                // token.
                AddStay(current.Ident, graph);
                current.Type = AtcElementType.Stay;

                result.OffsetToNextElement += 1;
                result.Status = HandlingStatus.FullySuccessful;
                return result;
            }

            return result;
        }

        /// <summary>
        /// Overwrites StayInfo on the value of each node returned by BuildExtendList.
        /// </summary>
        private void AddStay(string stay, Graph.Graph<Contract.RoutePoint> graph)
        {
            foreach(Graph.Node<Contract.RoutePoint> rp in graph.BuildExtendList())
            {
                rp.Value.StayInfo = stay;
            }
        }

        /// <summary>
        /// Regex.IsMatch throws ArgumentNullException for a null item.
        /// </summary>
        public static bool IsStay(string atcItem)
        {
            return rexStay.IsMatch(atcItem);
        }
    }
}
