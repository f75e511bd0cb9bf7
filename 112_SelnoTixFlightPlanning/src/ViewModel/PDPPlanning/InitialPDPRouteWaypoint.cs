/*
 * Pairs a mainlog waypoint with an ATC route string and a distance to that waypoint.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;

namespace SelnoTix.FlightPlanning.ViewModel.PDPPlanning
{
    public class InitialPDPRouteWaypoint
    {
        public IMainlogWaypoint Waypoint { get; set; }
        public string ATCRoute { get; set; }
        public double DistanceToWaypoint { get; set; }
    }
}
