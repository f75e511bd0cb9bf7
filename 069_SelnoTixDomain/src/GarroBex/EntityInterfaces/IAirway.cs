using System.Collections.Generic;
using SelnoTix.Domain.GarroBex.NavLookup;

namespace SelnoTix.Domain.GarroBex.EntityInterfaces
{
    /// <summary>
    /// An airway given as an ordered chain of route points.
    /// </summary>
    public interface IAirway
    {
        LinkedList<IATCRoutePoint> Points { get; }
    }
        
}
