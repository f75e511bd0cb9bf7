/*
 * Declares a per-user manager for extra airport information. It lists every entry, fetches one by
 * ICAO airport code, or recalculates from a flight specification.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using ASInterfaces.ManagerInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMAdditionalAirportInformationManager : IUserSpecificManager
    {
        IEnumerable<IEAdditionalAirportInfo> GetAdditionalAirportInfo();
        IEAdditionalAirportInfo GetAdditionalAirportInfoByAirportICAOCode(string airportICAOCode);
        void Recalculate(IEFlightSpecification iFlightSpec);
    }
}
