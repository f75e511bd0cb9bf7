namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning 
{
    /// <summary>
    /// Status for finding initial PDP point
    /// </summary>
    public enum FindInitialPdpPointStatus
    {
        /// <summary>
        /// Success
        /// </summary>
        Success,

        /// <summary>
        /// Failed
        /// </summary>
        Failed
    }
}
