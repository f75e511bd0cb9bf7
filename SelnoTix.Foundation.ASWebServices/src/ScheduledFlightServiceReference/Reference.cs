// Client proxy of the scheduled-flight service: dated flights uploaded to an account's flight list
// under a user's name and password (109's flight agenda).
namespace SelnoTix.Foundation.ASWebServices.ScheduledFlightServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using System.Threading.Tasks;

    /// <summary>
    /// A different contract namespace from the retrieval proxy's, so uploading and retrieving go
    /// through separate contracts.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/scheduledflight")]
    public interface IScheduledFlight
    {
        /// <summary>
        /// Takes userName, password, accountName in that order, unlike the retrieval call, which
        /// starts with accountName; all three are plain strings, so a swapped order still compiles.
        /// </summary>
        [OperationContract]
        FlightChanges UploadScheduledFlights(string userName, string password, string accountName, Flight[] flights);
    }

    public class ScheduledFlightClient : ClientBase<IScheduledFlight>, IScheduledFlight
    {
        public ScheduledFlightClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public FlightChanges UploadScheduledFlights(string userName, string password, string accountName, Flight[] flights)
            => Channel.UploadScheduledFlights(userName, password, accountName, flights);

        /// <summary>
        /// Runs the blocking call on a thread-pool thread through the same client; a failure comes
        /// back as the faulted Task's exception when awaited.
        /// </summary>
        public Task<FlightChanges> UploadScheduledFlightsAsync(string userName, string password, string accountName, Flight[] flights)
            => Task.Run(() => UploadScheduledFlights(userName, password, accountName, flights));
    }

    /// <summary>
    /// A separate, smaller type than the retrieved ScheduledFlight, and its Airport and Crew are
    /// this namespace's own types, so moving a retrieved flight into an upload takes a
    /// field-by-field copy.
    /// </summary>
    [DataContract]
    public class Flight
    {
        [DataMember] public Airport[] Airports { get; set; }
        [DataMember] public string AircraftRegistration { get; set; }
        [DataMember] public DateTime ScheduledTimeOfDeparture { get; set; }
        [DataMember] public DateTime ScheduledTimeOfArrival { get; set; }
        [DataMember] public string CommercialFlightNumber { get; set; }
        [DataMember] public Crew[] Crew { get; set; }
        [DataMember] public bool AutomaticProcessing { get; set; }
    }

    /// <summary>
    /// Departure is 0 and Arrival 1, the same numbers as Origin and Destination in the retrieval
    /// proxy's AirportType.
    /// </summary>
    public enum AirportType { Departure, Arrival }

    [DataContract]
    public class Airport
    {
        [DataMember] public AirportType Type { get; set; }
        [DataMember] public string Icao { get; set; }
    }

    [DataContract]
    public class Crew
    {
        [DataMember] public string Type { get; set; }
        [DataMember] public string Code { get; set; }
    }

    /// <summary>The service's reply to an upload; its callers read nothing of it.</summary>
    [DataContract]
    public class FlightChanges
    {
    }
}
