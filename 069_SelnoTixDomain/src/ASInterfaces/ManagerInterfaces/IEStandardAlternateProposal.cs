/*
 * Pairs one route string to the alternate with several candidate alternate airports.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IEStandardAlternateProposal
    {
        string RouteToAlternate { get; set; }
        IEnumerable<IAirport> AlternateAirports { get; set; }
    }
}
