/*
 * Reads the standard via and not-via entries that apply to a flight specification.
 */
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMStandardViaNotViaManager : IUserSpecificManager
    {
        IEnumerable<IEViaNotVia> GetStandardViaNotVia(IEFlightSpecification flightSpec);
    }
}
