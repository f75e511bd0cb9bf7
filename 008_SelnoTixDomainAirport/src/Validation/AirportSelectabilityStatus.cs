namespace SelnoTix.Domain.Airport.Validation
{
    /// <summary>
    /// Set by AirportValidator.SetSelectabilityStatus; a null minimum length always yields Valid.
    /// </summary>
    public enum AirportSelectabilityStatus
    {
        Valid,
        InvalidRunwayLength,
        // The names the airport pickers' callers (FlightPlanning, ICAOFlightPlanningLite) give the valid status.
        OK = Valid,
        Selectable = Valid,
        SELECTABLE = Valid
    }
}
