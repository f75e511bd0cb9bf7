namespace SelnoTix.Domain.DraftFlight
{
    /// <summary>
    /// NoError is the first member and so the default value.
    /// </summary>
    public enum ESaveCommandReturnType
    {
        NoError,
        FlightLogNull,
        FlightPlanError
    }
}
