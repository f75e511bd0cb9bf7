/*
 * Declares a route point for composed route output: a read-only identifier plus settable text for
 * the connection, altitude, speed, flight rule and stay information.
 */
using SelnoTix.Geography.Calculations;

namespace SelnoTix.Utility.ATCRoute
{
    public interface IATCComposerRoutePoint
    {
        string Identifier { get; }

        string ConnectionToNext { set; get; }
        string Altitude { set; get; }
        string Speed { set; get; }

        string FlightRule { set; get; }
        string StayInfo { set; get; }

    }
}
