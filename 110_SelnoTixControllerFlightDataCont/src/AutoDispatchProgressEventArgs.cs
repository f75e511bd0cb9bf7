/*
 * Pairs a flight identifier with a progress message; the constructor sets both, and either can be
 * replaced later.
 */
namespace SelnoTix.Controller.FlightDataController
{
    public class AutoDispatchProgressEventArgs
    {
        public AutoDispatchProgressEventArgs(string flightId, string message)
        {
            FlightId = flightId;
            Message = message;
        }

        public string FlightId { get; set; }

        public string Message { get; set; }
    }
}
