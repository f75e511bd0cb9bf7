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
        Aborted
    }
}
