namespace SelnoTix.FlightPlanningViewBaseClasses.Enums
{
    /// <summary>
    /// Planning steps; declaration order gives the default integer values, so reordering changes
    /// any stored or compared numbers.
    /// </summary>
    public enum GuideItemTypes
    {
        FlightData,
        Route,
        Crew,
        Fuel,
        MassAndBalance,
        BorderIntersection,
        Dispatch,
    }
}
