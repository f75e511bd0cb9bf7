/*
 * Holds one route message text with its RouteMessageType and its source string.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightRouteMessage
    {
        string Message { get; set; }
        RouteMessageType Type { get; set; }
        string Source { get; set; }
    }
}
