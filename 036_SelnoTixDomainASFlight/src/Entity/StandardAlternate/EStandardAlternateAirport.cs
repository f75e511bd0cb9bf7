/*
 * Pairs one alternate airport with the route text that leads to it, as plain settable properties.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.ManagerInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.StandardAlternate
{
    public class EStandardAlternateAirport : IEStandardAlternateAirport
    {
        public IAirport AlternateAirport { get; set; }
        public string RouteToAlternate { get; set; }
    }
}
