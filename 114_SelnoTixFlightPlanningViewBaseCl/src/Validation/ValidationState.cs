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

        // The names of the mass-and-balance page (121).
        StopWarning,
        // The guide's mass-and-balance step when the load type has none (112).
        Skip,
        None = NotSet,
        Success = Ok,
        // 116's name.
        Valid = Ok,
        // The names the guide items (112) give the states.
        Default = NotSet,
        NotCompleted = AwatingInput,
        Completed = Ok,
        // The names of the guide and the border intersection page (112).
        Invalid = Error,
        InProgress = AwatingInput,
        // The names of 112's crew, route, fuel, dispatch and flight pages.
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
