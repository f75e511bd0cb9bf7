/*
 * Holds two small enums: flight report choices and whether best-CG takeoff fuel is automatic or
 * set.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum FlightReportOption
    {
        DefaultSetting,

        PreFlight,

        NoReport
    }

    public enum BestCGTakeoffFuel
    {
        Auto,

        Set
    }
}
