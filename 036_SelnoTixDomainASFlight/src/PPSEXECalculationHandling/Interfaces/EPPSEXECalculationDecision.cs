namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces
{
    /// <summary>
    /// What the performer did with a queued calculation.
    /// </summary>
    public enum EPPSEXECalculationDecision
    {
        NotSet,
        Invoked,
        ReusedResult,
        Aborted,
        DISPLAY,
        LOAD_REFERENCE_FLIGHTLOG,
        NOT_SET = NotSet,
    }
}
