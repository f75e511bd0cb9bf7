/*
 * Domain airway that holds its route points in a linked list, copied in order from the sequence
 * given to the constructor.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;

namespace NavLookup.Entities
{
    public class Airway : IAirway
    {
        public LinkedList<IATCRoutePoint> Points { get; }

        public Airway(IEnumerable<IATCRoutePoint> points)
        {
            Points = new LinkedList<IATCRoutePoint>(points);
        }
    }
}
