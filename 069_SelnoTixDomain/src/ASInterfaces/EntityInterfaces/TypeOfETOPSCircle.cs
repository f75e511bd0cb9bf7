/*
 * ETOPS circle kinds with aliases. EMERGENCY, OEI and LTE reuse 1 to 3, CUSTOM and CustomCircle
 * reuse 0, EngineCircle reuses 4, and MinimumCircle is 8.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum TypeOfETOPSCircle
    {
        Custom,
        Structual0,
        Structual1,
        Structual2,
        CriticalEngineOut = 4,
        Cruise = 5,
        Transition = 6,
        CUSTOM = Custom,
        EMERGENCY = Structual0,
        OEI = Structual1,
        LTE = Structual2,
        StructualCircle = 7,
        MinimumCircle,
        CustomCircle = Custom,
        EngineCircle = CriticalEngineOut,
    }
}
