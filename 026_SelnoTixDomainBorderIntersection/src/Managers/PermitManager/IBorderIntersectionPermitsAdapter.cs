/*
 * Returns the configured permits. Because BorderIntersectionPermit implements
 * IBorderIntersectionPermit, they can be passed straight to the permit matcher.
 */
using System.Collections.Generic;
using SelnoTix.Domain.BorderIntersection.Entity;

namespace SelnoTix.Domain.BorderIntersection.Managers.PermitManager
{
    public interface IBorderIntersectionPermitsAdapter
    {
        IEnumerable<BorderIntersectionPermit> GetPermits();
    }
}
