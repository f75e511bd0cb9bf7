/*
 * Exposes an airway as an ordered linked list of its route points.
 */
using SelnoTix.Geography.Calculations;
using System.Collections.Generic;

namespace SelnoTix.Utility.ATCRoute
{
    public interface IAirway
    {
        LinkedList<IATCRoutePoint> Points { get; }
    }
}
