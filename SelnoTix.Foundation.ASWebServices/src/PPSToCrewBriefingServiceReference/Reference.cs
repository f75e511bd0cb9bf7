// Client proxy of the PPS-to-crew-briefing service: worldwide METAR, TAF and LTA text, one
// "ICAO;text" line per station; and the optimized route of a crew-briefing flight.
namespace SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference
{
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/ppstocrewbriefing")]
    public interface IPPSToCrewBriefing
    {
        [OperationContract] string GetAllMetarsExcludeInvalidChars();
        [OperationContract] string GetAllTafs();
        [OperationContract] string GetAllLtas();
        [OperationContract] OptimizedRoute GetOptimizedRoute(string userName, string password, int crewBriefingId);
    }

    public class PPSToCrewBriefingClient : ClientBase<IPPSToCrewBriefing>, IPPSToCrewBriefing
    {
        public PPSToCrewBriefingClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public string GetAllMetarsExcludeInvalidChars() => Channel.GetAllMetarsExcludeInvalidChars();
        public string GetAllTafs() => Channel.GetAllTafs();
        public string GetAllLtas() => Channel.GetAllLtas();
        public OptimizedRoute GetOptimizedRoute(string userName, string password, int crewBriefingId) => Channel.GetOptimizedRoute(userName, password, crewBriefingId);
    }

    /// <summary>The optimized route of a flight: its id and its ATC route (which may start with a speed/level group).</summary>
    [System.Runtime.Serialization.DataContract(Namespace = "http://selnotix.aswebservices/ppstocrewbriefing")]
    public class OptimizedRoute
    {
        [System.Runtime.Serialization.DataMember] public int Id { get; set; }
        [System.Runtime.Serialization.DataMember] public string ATCRoute { get; set; }
    }
}
