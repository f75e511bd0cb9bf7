/*
 * Carries the outcome of searching for an initial PDP point: the route and position found, a
 * status, an error text and the fuel comparison.
 */
using SelnoTix.Domain.ASRoute;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning
{
    internal class FindInitialPDPPointResult
    {
        public EFlightRoute PDPRoute { get; set; }
        public IntermediateRoutePosition PDPPoint { get; set; }
        public FindInitialPdpPointStatus Status { get; set; }
        public string ErrorString { get; set; }
        public Interfaces.IComparePdpRouteValuesResult CompareResult { get; set; }
    }
}
