/*
 * Holds route validation results for automatic dispatch in four separate lists, one for each route
 * target: destination, first alternate, second alternate and destination alternate.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;

namespace SelnoTix.Controller.FlightDataController
{
    public class AutoDispatchNonValidRoutes
    {
        /// <summary>
        /// None of the four lists is created here, so each stays null until a caller assigns one.
        /// </summary>
        public System.Collections.Generic.List<SelnoTix.Domain.ASFlight.Entity.FlightValidation.RouteValidationResult> DestinationRouteValidationResults { get; set; }
        public System.Collections.Generic.List<SelnoTix.Domain.ASFlight.Entity.FlightValidation.RouteValidationResult> Alternate1RouteValidationResults { get; set; }
        public System.Collections.Generic.List<SelnoTix.Domain.ASFlight.Entity.FlightValidation.RouteValidationResult> Alternate2RouteValidationResults { get; set; }
        public System.Collections.Generic.List<SelnoTix.Domain.ASFlight.Entity.FlightValidation.RouteValidationResult> DestinationAlternateRouteValidationResults { get; set; }
    }
}
