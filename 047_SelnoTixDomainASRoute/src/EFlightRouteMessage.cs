/*
 * Route message holding a text, its RouteMessageType and a source string, all set by the
 * constructor and still writable afterwards.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASRoute
{

    public class EFlightRouteMessage : IEFlightRouteMessage
    {
        public EFlightRouteMessage(string message, RouteMessageType type, string source)
        {
            Message = message;
            Type = type;
            Source = source;
        }

        public string Message { get; set; }

        public RouteMessageType Type { get; set; }

        public string Source { get; set; }

    }

}
