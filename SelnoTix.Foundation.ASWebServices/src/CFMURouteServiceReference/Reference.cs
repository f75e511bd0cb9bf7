// Client proxy of the CFMU route service: the routes that the network manager proposes for a city
// pair, an aircraft, its flight rules and type of flight, a cruising level and a departure time.
namespace SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/cfmuroute")]
    public interface ICFMURouteService
    {
        [OperationContract]
        CFMURouteResponse GetCFMURoutes(CFMURouteRequest request);
    }

    public class CFMURouteServiceClient : ClientBase<ICFMURouteService>, ICFMURouteService
    {
        public CFMURouteServiceClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public CFMURouteResponse GetCFMURoutes(CFMURouteRequest request) => Channel.GetCFMURoutes(request);
    }

    [DataContract]
    public class CFMURouteRequest
    {
        [DataMember] public string CustomerName { get; set; }
        [DataMember] public string DepartureIcao { get; set; }
        [DataMember] public string DestinationIcao { get; set; }
        [DataMember] public string AircraftIcaoType { get; set; }
        [DataMember] public string TailNumber { get; set; }
        /// <summary>ICAO item 8 letters: rules (I, V, Y, Z) and type of flight (S, N, G, M, X).</summary>
        [DataMember] public string FlightRules { get; set; }
        [DataMember] public string TypeOfFlight { get; set; }
        [DataMember] public int FlightLevel { get; set; }
        [DataMember] public int CruiseSpeedInKnots { get; set; }
        [DataMember] public DateTime DepartureTime { get; set; }
        [DataMember] public int MaxNumberOfRoutes { get; set; }
    }

    /// <summary>The routes found, or the error message of the network manager when there are none.</summary>
    [DataContract]
    public class CFMURouteResponse
    {
        [DataMember] public CFMURoute[] Routes { get; set; }
        [DataMember] public string ErrorMessage { get; set; }
    }

    /// <summary>A route as item 15 of a flight plan (speed/level group first) and its length in nautical miles.</summary>
    [DataContract]
    public class CFMURoute
    {
        [DataMember] public string ATCRoute { get; set; }
        [DataMember] public double Distance { get; set; }
    }
}
