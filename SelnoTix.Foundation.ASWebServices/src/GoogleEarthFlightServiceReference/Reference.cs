// Client proxy of the Google Earth flight service: the customer's flights as a KML document, those in the air now
// or those of today.
namespace SelnoTix.Foundation.ASWebServices.GoogleEarthFlightServiceReference
{
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/googleearthflight")]
    public interface IGoogleEarthFlight
    {
        [OperationContract] string GetCustomerAirborneFlights(string userName, string password);
        [OperationContract] string GetCustomerTodayFlights(string userName, string password);
    }

    public class GoogleEarthFlightClient : ClientBase<IGoogleEarthFlight>, IGoogleEarthFlight
    {
        public GoogleEarthFlightClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public string GetCustomerAirborneFlights(string userName, string password) => Channel.GetCustomerAirborneFlights(userName, password);
        public string GetCustomerTodayFlights(string userName, string password) => Channel.GetCustomerTodayFlights(userName, password);
    }
}
