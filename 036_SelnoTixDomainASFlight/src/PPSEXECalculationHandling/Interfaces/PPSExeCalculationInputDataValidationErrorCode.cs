namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces
{
    /// <summary>
    /// Why the input of a PPS calculation was refused (NotSet until validated, None when valid).
    /// </summary>
    public enum PPSExeCalculationInputDataValidationErrorCode
    {
        NotSet,
        None,
        MissingFlightSpecification,
        MissingAircraft,
        MissingAircraftType,
        LocalFlightMissingRoute,
        FlightRouteLocalButNotAvailableInNav,
        ALT1FlightlevelZeroOrLower,
        ALT1FlightlevelTooHigh,
        ALT2FlightlevelZeroOrLower,
        ALT2FlightlevelTooHigh
    }
}
