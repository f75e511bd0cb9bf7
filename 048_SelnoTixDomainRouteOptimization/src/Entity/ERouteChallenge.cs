/*
 * Data holder for one route challenge row filled by GetRouteChallenges, with its trigger kept as a
 * nested trigger object.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;

namespace SelnoTix.Domain.RouteOptimization.Entity
{
    public class ERouteChallenge : IERouteChallenge
    {
        public int OptimizedRouteId { get; set; }

        public int FlightLogId { get; set; }

        public string FLT { get; set; }

        public IEOptimalTrigger OptimalTrigger { get; set; }
    }
}
