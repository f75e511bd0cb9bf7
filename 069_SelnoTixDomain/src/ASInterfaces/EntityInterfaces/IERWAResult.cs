/*
 * Result of an RWA call: a success flag with error text, the flight id, takeoff and landing
 * results, a byte document, a report string and a message.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERWAResult
    {
        bool Success { get; set; }
        string ErrorText { get; set; }
        string FlightId { get; set; }
        IERWATakeoffResult Takeoff { get; set; }
        IERWALandingResult Landing { get; set; }
        byte[] RWADocument { get; set; }
        string RWAReport { get; set; }
        string Message { get; set; }
    }
}
