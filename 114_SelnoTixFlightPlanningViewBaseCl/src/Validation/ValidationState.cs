namespace SelnoTix.FlightPlanningViewBaseClasses.Validation
{
    /// <summary>
    /// NotSet comes first, so it is the default value of an uninitialized field.
    /// </summary>
    public enum ValidationState
    {
        NotSet,
        AwatingInput,
        Ok,

        Error,

        // The names of the mass-and-balance page.
        StopWarning,
        // The guide's mass-and-balance step when the load type has none (FlightPlanning).
        Skip,
        None = NotSet,
        Success = Ok,
        // ICAOFlightPlanningLite's name.
        Valid = Ok,
        // The names FlightPlanning's guide items give the states.
        Default = NotSet,
        NotCompleted = AwatingInput,
        Completed = Ok,
        // The names of the guide and the border intersection page (FlightPlanning).
        Invalid = Error,
        InProgress = AwatingInput,
        // The names of FlightPlanning's crew, route, fuel, dispatch and flight pages.
        NO_INPUT = NotSet,
        Unset = NotSet,
        NotValidated = NotSet,
        SOME_INPUT = AwatingInput,
        ActionNeeded = AwatingInput,
        ALL_OK = Ok,
        RouteValid = Ok,
        RouteInvalid = Error,
        Warning = StopWarning
    }
}
