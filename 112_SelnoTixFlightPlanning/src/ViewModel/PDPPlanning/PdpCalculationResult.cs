/*
 * Carries the outcome of a PDP calculation: a status, the chosen point, an error text and a
 * timeout flag.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning {

    public class PdpCalculationResult {

        public PdpCalculationStatus Status { get; set; }

        public PDPPoint PDPPoint { get; set; }

        public string ErrorString { get; set; }

        public bool TimeOutOccurred { get; set; }
    }
}
