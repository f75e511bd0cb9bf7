/*
 * Supplies candidate routes between two airports from three sources. CFMU routes are limited by
 * flight level, departure time, aircraft, flight rules, flight type and a maximum count. Recently
 * filed routes take a validator and a user. US routes take only the two airports.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMRouteManager : IUserSpecificManager
    {
        List<IELegacyRoute> GetCFMURoutes(IAirport departureAirport, IAirport destinationAirport, IEAircraft aircraft, IEFlightRules flightRules, IEATCTypeOfFlight flightType, int flightlevel, DateTime departureTime, int maxNumberOfRoutes);

        /// <summary>
        /// Takes the airports as identifier strings, whereas the other two lookups take airport
        /// objects.
        /// </summary>
        List<IELegacyRoute> GetRecentlyFiledRoutes(SelnoTix.Domain.ASInterfaces.LogicInterfaces.IRouteValidator validator, string departureAirport, string destinationAirport, IUser user, int flightlevel, DateTime departureTime, IEAircraft aircraft);

        List<IELegacyRoute> GetUSRoutes(IAirport departureAirport, IAirport destinationAirport);

        void Clean();
    }
}
