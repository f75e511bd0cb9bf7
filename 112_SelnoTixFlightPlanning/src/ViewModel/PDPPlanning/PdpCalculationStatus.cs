namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning
{
    /// <summary>
    /// Status for PdpCalculation
    /// </summary>
    public enum PdpCalculationStatus
    {
        /// <summary>
        /// PDP has not yet been run
        /// </summary>
        NotStarted,

        /// <summary>
        /// PDP calculation is in progress
        /// </summary>
        InProgress,

        /// <summary>
        /// PDP calculation was successfully completed
        /// </summary>
        Success,

        /// <summary>
        /// PDP calculation failed
        /// </summary>
        Failed,
    }
}
