/*
 * Enumerates which flight log of a PPS calculation a result belongs to and what kind of upload
 * started the calculation.
 */
namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    public enum PPSCalcFlightLogType : int
    {
        Destination,
        Alternate1,
        Alternate2,
        DPP,
        DPPAlternate,
        RIF,
        DepartureAlternate,
        PDP
    }

    public enum PPSCalcUploadType : int
    {
        None,
        AutoDispatch,
        RecalcPPS7,
        PPS8,
        RecalcPPS8,
        /// <summary>
        /// WebDispatch is pinned to 5, its implicit position anyway, so USER follows as 6.
        /// </summary>
        WebDispatch = 5,
        // The schedule flights upload: its auto-upload managers set this type
        USER,
        AutoUploadSchedule = AutoDispatch,
        AUTO = AutoDispatch,
    }
}
