/*
 * A path as a list of ATC route points with a double length.
 */
using SelnoTix.Domain.ASInterfaces.NavLookup;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IPath
    {
        List<IATCRoutePoint> Points { get; }
        double Length { get; }
    }
}
