namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Represents the current state of the FlightPlanningViewModel
    /// </summary>
    public enum GuideStep
    {
        /// <summary>
        /// The order follows the planning guide steps from flight data through to ATC information.
        /// </summary>
        Data,
        Route,
        Crew,
        Fuel,
        MassAndBalance,
        AtcInfo     
    }
}
