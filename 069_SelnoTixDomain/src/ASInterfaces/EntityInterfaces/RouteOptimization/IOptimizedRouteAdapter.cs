/*
 * Contract for the route optimization store: it fetches open route challenges and the FIRs to
 * avoid, saves an optimized route, moves a route between the four OptimizedRouteStatus states, or
 * deletes it.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization
{
    public interface IOptimizedRouteAdapter
    {
        IEnumerable<IERouteChallenge> GetRouteChallenges();
        IEnumerable<string> GetAvoidFIRs(string PPSName ,string departureICAO, string destinationICAO);
        int SaveResult(IEOptimizedRoute route);
        int MarkAsClosed(int optimizedRouteId);
        int MarkAsOpen(int optimizedRouteId);
        int MarkAsInProgress(int optimizedRouteId);
        int MarkAsError(int optimizedRouteId);
        void Delete(int optimizedRouteId);
    }
}
