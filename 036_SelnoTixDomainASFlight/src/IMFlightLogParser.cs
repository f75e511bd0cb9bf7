/*
 * Try-style parser that builds an IFlightLog from main log text, using the given flight
 * specification and route.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;

namespace SelnoTix.Domain.ASFlight
{
    public interface IMFlightLogParser
    {
        bool DoParse(string mainLogString, EFlightSpecification flightSpec, EFlightRoute route, out IFlightLog retVal);
    }
}
