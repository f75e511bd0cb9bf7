/*
 * Pairs a single alternate airport with the route string leading to it.
 */
using SelnoTix.NavigationDatabase.Interfaces;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IEStandardAlternateAirport
    {
        string RouteToAlternate { get; set; }
        IAirport AlternateAirport { get; set; }
    }
}
