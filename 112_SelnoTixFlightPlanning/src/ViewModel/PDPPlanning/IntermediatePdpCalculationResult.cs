/*
 * Bundles a PDP calculation result with an intermediate route position and a PDP route, all as
 * settable properties.
 */
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning
{
    internal class IntermediatePdpCalculationResult
    {
        public PdpCalculationResult PdpCalculationResult { get; set; }

        public IntermediateRoutePosition RoutePosition { get; set; }

        public EPDPRoute Route { get; set; }
    }
}
