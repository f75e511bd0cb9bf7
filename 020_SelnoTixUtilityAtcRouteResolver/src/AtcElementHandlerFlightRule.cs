/*
 * Handles the VFR, IFR, OAT and GAT tokens. A rule must directly follow a point, and it may carry
 * no speed/level suffix. The rule is written onto every node the graph returns from
 * BuildExtendList, and the token is marked as a Rule that consumes only itself. Other idents
 * return the fresh result untouched.
 */
using System;
using SelnoTix.Utility.AtcRouteResolver.Contract;
using SelnoTix.Utility.AtcRouteResolver.Graph;
using SelnoTix.Utility.AtcRouteResolver.Models;
using static SelnoTix.Utility.AtcRouteResolver.Models.AtcElementType;

namespace SelnoTix.Utility.AtcRouteResolver
{
    internal class AtcElementHandlerFlightRule : AtcElementHandlerBase, IAtcElementHandlerFlightRule
    {
        public ElementHandlingResult Handle(AtcElement current, Graph<RoutePoint> graph)
        {
            var result = new ElementHandlingResult();
            if (current == null)
            {
                result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError("<UNK>", "Current element in the ATC plan is not expected to be unassigned."));
                return result;
            }

            if (IsFlightRule(current.Ident))
            {
                // Because of the null-conditional, a rule with no previous element compares null
                // to Point and fails, so a route cannot start with a rule.
                if (current.Previous?.Type != Point)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "Flight rule must follow a point."));
                    return result;
                }

                if (current.Source.Length > current.Ident.Length)
                {
                    result = this.AdjustResult(result, HandlingStatus.Failed, new AtcTokenError(current.Ident, "Speed/level change is not allowed on the flight rule element: " + current.Source + "."));
                    return result;
                }

                AddFlightRule(current.Ident, graph);

                current.Type = Rule;
                ++result.OffsetToNextElement;

                result.Status = HandlingStatus.FullySuccessful;
                return result;
            }

            return result;
        }

        /// <summary>
        /// Mutates the node values in place: each node the graph returns from BuildExtendList gets
        /// its FlightRule replaced by the given text.
        /// </summary>
        public void AddFlightRule(string rule, Graph<RoutePoint> graph)
        {
            var lastSteps = graph.BuildExtendList();
            foreach (var node in lastSteps)
            {
                node.Value.FlightRule = rule;
            }
        }

        /// <summary>
        /// Exact, case-sensitive comparison, unlike the case-insensitive identifier patterns in the
        /// other handlers.
        /// </summary>
        public static bool IsFlightRule(string atcItem)
        {
            return atcItem == "VFR" || atcItem == "IFR" || atcItem == "OAT" || atcItem == "GAT"; 
        }
    }
}
