using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASMediator;

namespace SelnoTix.Domain.Flight
{
    /// <summary>
    /// The flights of one location (or of a sequence of locations), keyed by their unique id.
    /// </summary>
    public interface IMFlightRepository : IMGenericRepository<Guid, EFlightSpecification>
    {
    }
}
