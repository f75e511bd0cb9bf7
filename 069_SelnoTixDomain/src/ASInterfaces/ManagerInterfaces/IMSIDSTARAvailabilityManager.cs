/*
 * Reads SID/STAR availabilities for a flight. It can also resolve a given set of availabilities
 * with point ids, using the departure time and both airports, and returns the resolved sequence.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMSIDSTARAvailabilityManager : IUserSpecificManager
    {
        IEnumerable<IESIDSTARAvailability> GetSIDSTARAvailability(IEFlightSpecification flightSpec);

        IEnumerable<IESIDSTARAvailability> ResolveAvailabilitiesWithPointIds(IEnumerable<IESIDSTARAvailability> availabilities, DateTime departureTime, IAirport departureAirport, IAirport destinationAirport);
    }
}
