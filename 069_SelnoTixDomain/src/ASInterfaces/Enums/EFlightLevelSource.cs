namespace SelnoTix.Domain.ASInterfaces.Enums
{
    /// <summary>
    /// Set flag to ByCalculator when Field 26 does not exist,
    /// ByRouteSelection when Field 26 does exist,
    /// ByUserSelection when there is a user interaction,
    /// ByRecalcSelection in case of a selection during the recalculation
    /// </summary>
    public enum EFlightLevelSource
    {
        /// <summary>
        /// Tells who decided the flight level. NotSet is the default value 0.
        /// </summary>
        NotSet = 0,
        ByCalculator = 1,
        ByRouteSelection = 2,
        ByUserSelection = 3,
        ByRecalcSelection = 4,
        ByAutoDispatchSelection = 5,
        ByExternalData = 6,
        ByCompanyRouteRestrictions = 7,
        Backup = 8,
        CalculatedInitialFlightlevel = 9,
        Lido = 10,
        PDPPlanning = 11,
        User = ByUserSelection,
        FlightRouteFL = 12,
        MEL,
        OptimumFL,
        ReceommendedByFlight,
        None = NotSet,
        Route = ByRouteSelection,
        COMPANY = ByCompanyRouteRestrictions,
        System = CalculatedInitialFlightlevel,
        Auto = ByCalculator,
        Automatic = ByCalculator,
        Fpl = ByExternalData,
        // a level the user sets on a leg's route view (the route data controllers)
        UserInput = ByUserSelection,
        Manual = ByUserSelection,
        Destination = ByUserSelection,
        // FlightPlanning's flight view: the level a user picks there, the selected route's level (the flight data controller sets it
        // as FlightRouteFL), the optimum and the level of a flight already filed to crew briefing
        FlightPlanningView = ByUserSelection,
        FlightPlanning = ByUserSelection,
        UserChanged = ByUserSelection,
        SelectedRoute = FlightRouteFL,
        Optimal = OptimumFL,
        OptimalWithinCompanyRouteRestrictions = ByCompanyRouteRestrictions,
        AlreadyFiled = ByExternalData,
        CrewBriefingData = ByExternalData,
    }
}
