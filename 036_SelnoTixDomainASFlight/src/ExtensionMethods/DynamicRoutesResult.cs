namespace SelnoTix.Domain.ASFlight.ExtensionMethods
{
    using SelnoTix.Domain.ASRoute;
    using System.Collections.Generic;

    /// <summary>
    /// Represents the result of a dynamic route generation operation.
    /// </summary>
    public class DynamicRoutesResult
    {
        /// <summary>
        /// Gets or sets the list of dynamically generated routes.
        /// </summary>
        public List<EFlightRoute> DynamicRoutes { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether dynamic route generation was successful.
        /// </summary>
        public bool Success { get; set; }

        /// <summary>
        /// Gets or sets the error code if the generation failed.
        /// </summary>
        public string ErrorCode { get; set; }

        /// <summary>
        /// Gets or sets the detailed error description for dynamic route generation.
        /// </summary>
        public string ErrorText { get; set; }
    }
}
