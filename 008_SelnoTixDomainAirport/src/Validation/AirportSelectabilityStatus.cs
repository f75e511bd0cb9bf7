namespace SelnoTix.Domain.Airport.Validation
{
    /// <summary>
    /// Set by AirportValidator.SetSelectabilityStatus; a null minimum length always yields Valid.
    /// </summary>
    public enum AirportSelectabilityStatus
    {
        Valid,
        InvalidRunwayLength
    }
}
