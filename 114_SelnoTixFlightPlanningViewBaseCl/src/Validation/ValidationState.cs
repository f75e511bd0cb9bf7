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
        InProgress = AwatingInput
    }
}
