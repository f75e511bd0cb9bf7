/*
 * Groups departure and destination airport identifier lists with via and not-via point arrays,
 * plus a string identifier.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEViaNotVia
    {
        List<string> DepartureAirportIdentifiers { get; set; }
        List<string> DestinationAirportIdentifiers { get; set; }
        string[] ViaPointIdentifiers { get; set; }
        string[] NotViaPointIdentifiers { get; set; }

        string GetIdentifier();
    }
}
