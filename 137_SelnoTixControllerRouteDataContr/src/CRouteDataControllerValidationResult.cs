/*
 * Immutable pair of a nullable validity flag and a message for a route data controller check.
 */
namespace SelnoTix.Controller.RouteDataController
{
    internal class CRouteDataControllerValidationResult
    {
        public CRouteDataControllerValidationResult(bool? isValid, string validationMessage)
        {
            this.IsValid = isValid;
            this.ValidationMessage = validationMessage;
        }

        public bool? IsValid { get; }
        public string ValidationMessage { get; }
    }
}
