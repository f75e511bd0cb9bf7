/*
 * Reports a route generation outcome as a success flag plus an error code and text.
 */
namespace SelnoTix.FlightPlanning.ViewModel
{
    public class RouteGenerationResponse
    {
        public bool Success { get; set; }
        public string ErrorCode { get; set; }
        public string ErrorText { get; set; }
    }
}
