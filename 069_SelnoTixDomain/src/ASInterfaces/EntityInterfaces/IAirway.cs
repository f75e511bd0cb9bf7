/*
 * Exposes an airway as an ordered linked list of ATC route points.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.NavLookup;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IAirway
    {
        LinkedList<IATCRoutePoint> Points { get; }
    }
        
}
