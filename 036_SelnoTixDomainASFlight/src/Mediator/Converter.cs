using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Turns the navigation data of an airport into the procedures the FLT loader sets on a route.
    /// </summary>
    internal static class Converter
    {
        /// <summary>
        /// The missed approaches of the airport's approaches in the NAV data valid at the given
        /// time, one per runway and missed-approach path, ending at the path's last point; only
        /// those of the given runway when one is given.
        /// </summary>
        public static IEnumerable<IMissedApproachWrapper> GetMissedApproachListForAirport(IAirport airport, DateTime dateTime, IRunway runway)
        {
            var missedApproaches = new List<IMissedApproachWrapper>();
            if (airport == null)
            {
                return missedApproaches;
            }
            var repository = NavigationDataManagerAccessor.Instance(dateTime).Repository;
            foreach (var approach in repository.GetApproachListForAirport(airport))
            {
                foreach (var approachRunway in approach.RunwayConnections.Where(r => runway == null || r.Identifier == runway.Identifier))
                {
                    foreach (var path in approach.GetMissedApproachPaths(approachRunway))
                    {
                        if (path != null && path.Any())
                        {
                            missedApproaches.Add(new MissedApproachWrapper(approach, approachRunway, path.LastPoint()));
                        }
                    }
                }
            }
            return missedApproaches;
        }
    }
}
