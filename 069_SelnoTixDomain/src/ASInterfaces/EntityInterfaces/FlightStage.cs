namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Different stages the flight can be in:
    /// </summary>
    public enum FlightStage
    {
        /// <summary>
        /// Coarse stages of a flight; implicit values 0 to 2 follow declaration order.
        /// </summary>
        TakeoffStage,
        CruiseStage,
        LandingStage,
        Ramp = 3,
    }
}
