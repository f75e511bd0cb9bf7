/*
 * Declares the AMEXSY lookup of a user's stored routes between two airports for a departure time.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public partial interface IAMEXSYService
    {
        AMEXSYStoredRoute[] GetAMEXSYRouteList(IUser user, string departureAirport, string destinationAirport, DateTime departureTime);
    }
}
