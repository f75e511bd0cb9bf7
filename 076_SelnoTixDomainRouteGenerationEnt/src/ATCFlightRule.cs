/*
 * Lists flight rule choices, including both mixed orders; members are numbered 0 to 3 in
 * declaration order.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum ATCFlightRule
    {
        IFR,
        VFR,
        IFR_THEN_VFR,
        VFR_THEN_IFR
    }
}
