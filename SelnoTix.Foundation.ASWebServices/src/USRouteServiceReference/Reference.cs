// Client proxy of the US route service: the preferred routes stored for an airport pair, each with the
// flight levels it is good for.
namespace SelnoTix.Foundation.ASWebServices.USRouteServiceReference
{
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [DataContract(Namespace = "http://selnotix.aswebservices/usroute")]
    public class StoredRoute
    {
        [DataMember] public string Route { get; set; }
        [DataMember] public int MinFlightLevel { get; set; }
        [DataMember] public int MaxFlightLevel { get; set; }
    }

    [ServiceContract(Namespace = "http://selnotix.aswebservices/usroute")]
    public interface IUSRoute
    {
        [OperationContract] StoredRoute[] FindRoutes(string userName, string password, string departureAirport, string destinationAirport);
    }

    public class USRouteClient : ClientBase<IUSRoute>, IUSRoute
    {
        public USRouteClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public StoredRoute[] FindRoutes(string userName, string password, string departureAirport, string destinationAirport) => Channel.FindRoutes(userName, password, departureAirport, destinationAirport);
    }
}
