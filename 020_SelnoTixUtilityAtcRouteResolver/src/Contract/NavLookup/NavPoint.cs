/*
 * Airway keeps the caller's list itself, not a copy, so later changes to that list show through
 * DirectedRoutePortions. Each portion's ConnectedPoints starts empty and has no setter, so it is
 * filled by adding to it.
 */
using System.Collections.Generic;

namespace SelnoTix.Utility.AtcRouteResolver.Contract.NavLookup
{
    public class Airway
    {
        public List<DirectedRoutePortion> DirectedRoutePortions { get; }

        public Airway(List<DirectedRoutePortion> routePortions)
        {
            DirectedRoutePortions = routePortions;
        }
    }
    
    public class DirectedRoutePortion
    {
        public List<RoutePoint> ConnectedPoints { get; } = new List<RoutePoint>();
    }
}
