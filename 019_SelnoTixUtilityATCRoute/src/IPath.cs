/*
 * Describes one candidate procedure path as a list of route points with a length.
 */
using SelnoTix.Geography.Calculations;
using System.Collections.Generic;

namespace SelnoTix.Utility.ATCRoute
{
    public interface IPath
    {
        List<IATCRoutePoint> Points { get; }
        double Length { get; }
    }
}
