/*
 * Warning and information codes with explicit values: 100 to 105, 250 to 251, and 310.
 * Route_Probably_Not_Usable_SID_STAR shares 310 with SPECIFIC_SID_STAR_FAILED, so the two compare
 * equal.
 */
namespace SelnoTix.Domain.ASFlight
{
    public enum PPSErrorWarning
    {
        WARN_FL_TOO_HIGH_RVSM = 100,
        WARN_FL_TOO_HIGH_VFR = 101,
        WARN_USES_HISTIORICAL_WINDS = 102,
        INFO_PAX_AUTO_OFFLOADED = 103,
        WARN_ZFM_OVER_LIMIT = 104,
        WARN_TAKEOFF_OVER_LIMIT = 105,
        WARN_FLIGHTPLAN_UNDERFUELED = 250,
        WARN_ETOPS_FUEL = 251,
        SPECIFIC_SID_STAR_FAILED = 310,
        Route_Probably_Not_Usable_SID_STAR = SPECIFIC_SID_STAR_FAILED
    }
}
