namespace SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling
{
    /// <summary>
    /// ErrorResult for FlightSpecificationErrorHandling.
    /// </summary>
    public class FlightSpecificationErrorResult
    {
        /// <summary>
        /// Gets or sets ErrorCode
        /// </summary>
        public FlightSpecificationErrorCode ErrorCode { get; set; }

        /// <summary>
        /// Gets or sets ErrorString
        /// </summary>
        public string ErrorString { get; set; }

        /// <summary>
        /// Gets or sets ErrorOccurred
        /// </summary>
        public bool ErrorOccurred { get; set; }
    }
}
