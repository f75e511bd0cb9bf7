/*
 * Declares the single-engine operations subset of flight specification data: aircraft, departure
 * and destination airports, route, a read-only ATC route string and flight level.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    public interface ISingleEngineOpsFlightSpecData
    {
        IEAircraft Aircraft { get; set; }
        IAirport DepartureAirport { get; set; }
        IAirport DestinationAirport { get; set; }
        IEFlightRoute FlightRoute { get; set; }
        string ATCRoute { get; }
        int Flightlevel { get; set; }
    }
}
