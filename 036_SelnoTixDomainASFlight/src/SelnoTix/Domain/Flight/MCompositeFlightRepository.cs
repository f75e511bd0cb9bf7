using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASMediator;

namespace SelnoTix.Domain.Flight
{
    /// <summary>
    /// The flights of the locations of a sequence, over the repositories of its members.
    /// </summary>
    public class MCompositeFlightRepository : MGenericCompositeRepository<Guid, EFlightSpecification>, IMFlightRepository
    {
    }
}
