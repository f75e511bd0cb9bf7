using System;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;

namespace SelnoTix.Domain.Flight
{
    /// <summary>
    /// Reads the flights stored at one address and writes them through transactions.
    /// </summary>
    public interface IMFlightFoundationAdapter : IMGenericUpdateableAdapter<Guid, EFlightSpecification>
    {
    }
}
