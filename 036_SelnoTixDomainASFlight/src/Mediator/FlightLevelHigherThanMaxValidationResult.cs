/*
 * Carries the result of checking a flight level against a maximum; a new instance starts as higher
 * than max, with an empty error message.
 */
namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class FlightLevelHigherThanMaxValidationResult
    {
        public FlightLevelHigherThanMaxValidationResult()
        {
            HigherThanMax = true;
            ErrorMessage = string.Empty;
        }
        public bool HigherThanMax { get; set; }
        public int HighestValidFlightLevel { get; set; }
        public string ErrorMessage { get; set; }
    }
}
