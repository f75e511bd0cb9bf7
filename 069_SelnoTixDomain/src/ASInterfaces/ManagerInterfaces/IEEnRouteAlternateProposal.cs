/*
 * Holds a settable set of airports proposed as en-route alternates.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IEEnRouteAlternateProposal
    {
        IEnumerable<IAirport> AlternateAirports { get; set; }
    }
}
