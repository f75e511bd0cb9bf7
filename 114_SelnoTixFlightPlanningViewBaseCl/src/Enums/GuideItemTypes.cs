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
        // The border intersection step under the name its view model (FlightPlanning) gives it.
        Map = BorderIntersection,
        // The names FlightPlanning's flight view model registers and switches on.
        FlightPlanning_Flight = FlightData,
        FlightPlanning_Route = Route,
        FlightPlanning_Crew = Crew,
        FlightPlanning_Fuel = Fuel,
        FlightPlanning_MassAndBalance = MassAndBalance,
        FlightPlanning_BorderIntersection = BorderIntersection,
        FlightPlanning_FlightLog = Dispatch,
        BoarderIntersection = BorderIntersection
    }
}
