namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    /// <summary>
    /// Flight rules in force at a point of the FLT route path.
    /// </summary>
    public enum IfrVfrRules
    {
        IFR,
        VFR
    }
}
