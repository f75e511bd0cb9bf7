/*
 * Result of a route validation. IsValid is a nullable bool, so it has an unset state as well as
 * true and false.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.LogicInterfaces
{
    public interface IValidationResult
    {
        bool? IsValid { get; set; }
        IEnumerable<IERoutePoint> Points { get; set; }
        double RouteDistance { get; set; }
        int RoutePointCount { get; set; }
        string ValidationError { get; set; }
        string AtcRoute { get; set; }
    }
}
