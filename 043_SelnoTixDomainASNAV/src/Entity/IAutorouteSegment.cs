/*
 * Declares one route leg as settable properties: its start and end points, flight level, the
 * connection both as text and as a RouteConnectionType, an arrival flag and its length.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// One leg of an autorouter route.
    /// </summary>
    public interface IAutorouteSegment
    {
        int Flightlevel { get; set; }
        IPoint FromPoint { get; set; }
        IPoint ToPoint { get; set; }
        string Connection { get; set; }
        RouteConnectionType ConnectionType { get; set; }
        bool IsArrivalRoute { get; set; }
        ASLength Distance { get; set; }
    }
}
