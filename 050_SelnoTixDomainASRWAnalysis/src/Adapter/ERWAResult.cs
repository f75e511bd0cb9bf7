/*
 * Result of a runway-analysis call: Success and ErrorText give the outcome, Takeoff and Landing
 * the computed results, and RWADocument and RWAReport the report as bytes or as text.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter
{
    public class ERWAResult : IERWAResult
    {
        public bool Success { get; set; }

        public string ErrorText { get; set; }

        public string FlightId { get; set; }

        public IERWATakeoffResult Takeoff { get; set; }

        public IERWALandingResult Landing { get; set; }

        public byte[] RWADocument { get; set; }

        public string RWAReport { get; set; }

        public string Message { get; set; }
    }
}
