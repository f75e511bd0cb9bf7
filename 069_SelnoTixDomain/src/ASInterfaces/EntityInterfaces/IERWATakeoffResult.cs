/*
 * Takeoff side of an RWA result: flap, runway, weather, limit code and maximum runway takeoff
 * weight.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERWATakeoffResult
    {
        string TakeOffFlap { get; set; }
        string SelectedRunway { get; set; }
        IEAirportMetCondition Weather { get; set; }
        string LimitCode { get; set; }
        ASMass MaxRunwayTakeOffWeight { get; set; }
    }
}
