using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASMediator;

namespace SelnoTix.Domain.Flight
{
    /// <summary>
    /// The flights that one foundation adapter reads.
    /// </summary>
    public class MFlightRepository : MGenericRepository<Guid, EFlightSpecification>, IMFlightRepository
    {
        public MFlightRepository(IMFlightFoundationAdapter adapter)
            : base(adapter)
        {
        }
    }
}
