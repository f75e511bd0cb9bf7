/*
 * Classifies the kind of node an intersection point sits on along a route.
 */
namespace SelnoTix.Domain.BorderIntersection.Entity
{
    public enum IntersectionNodeType
    {
        Undefined,
        Airport,
        Runway,
        SID,
        STAR,
        CountryIntersection,
        FirIntersection,
        WayPoint,
    }
}
