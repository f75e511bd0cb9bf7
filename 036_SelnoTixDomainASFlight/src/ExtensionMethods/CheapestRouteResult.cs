namespace SelnoTix.Domain.ASFlight.ExtensionMethods
{
    using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
    using SelnoTix.Domain.ASRoute;
    using System.Collections.Generic;

    /// <summary>
    /// Represents the result of selecting the cheapest valid dynamic flight route, including the
    /// route itself, invalid validation results, and the dynamic route generation result.
    /// </summary>
    public class CheapestRouteResult
    {
        /// <summary>
        /// Gets or sets the cheapest valid dynamically generated flight route.
        /// </summary>
        public EFlightRoute CheapestRoute { get; set; }

        /// <summary>
        /// Gets or sets the list of validation results that failed for some routes.
        /// </summary>
        public List<RouteValidationResult> NonValidRouteValidationResults { get; set; }

        /// <summary>
        /// Gets or sets the result of the dynamic route generation process.
        /// </summary>
        public DynamicRoutesResult DynamicRouteGenerationResult { get; set; }
    }
}
