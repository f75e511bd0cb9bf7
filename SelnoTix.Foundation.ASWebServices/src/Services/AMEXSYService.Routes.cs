/*
 * Routes part of AMEXSYService: asks the client, as the user, for stored routes between two
 * airports at a departure time and returns its array unchanged.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public partial class AMEXSYService
    {
        public AMEXSYStoredRoute[] GetAMEXSYRouteList(IUser user, string departureAirport, string destinationAirport, DateTime departureTime) =>
            Client.GetAMEXSYRouteList(user.UserName.UserName, user.Password, departureAirport, destinationAirport, departureTime);
    }
}
