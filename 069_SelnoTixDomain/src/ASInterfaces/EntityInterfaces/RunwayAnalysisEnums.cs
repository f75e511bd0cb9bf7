namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// The airport role that a runway collection belongs to.
    /// </summary>
    public enum RunwayCollectionTypes
    {
        Departure,
        Destination,
        Alternate1,
        Alternate2,
        TakeOffAlternate
    }

    /// <summary>
    /// Rule set used for runway analysis.
    /// </summary>
    public enum RWAnalysisRuleSet
    {
        FAA_CIRC,
        ICAO
    }

    /// <summary>
    /// None comes first, so the zero value means no report.
    /// </summary>
    public enum RunwayAnalysisReportType
    {
        None,
        Departure,
        Destination,
        Alternate1,
        Alternate2,
        TakeoffAlternate
    }

    /// <summary>
    /// TakeoffLanding covers both phases; Null is a phase that is neither.
    /// </summary>
    public enum RunwayAnalysisFlightPhase
    {
        Takeoff,
        Landing,
        TakeoffLanding,
        Null
    }
}
