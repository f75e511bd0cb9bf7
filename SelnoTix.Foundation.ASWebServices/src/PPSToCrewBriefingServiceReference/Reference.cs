// Client proxy of the PPS-to-crew-briefing service: worldwide METAR, TAF and LTA text, one
// "ICAO;text" line per station.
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
    }

    public class PPSToCrewBriefingClient : ClientBase<IPPSToCrewBriefing>, IPPSToCrewBriefing
    {
        public PPSToCrewBriefingClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public string GetAllMetarsExcludeInvalidChars() => Channel.GetAllMetarsExcludeInvalidChars();
        public string GetAllTafs() => Channel.GetAllTafs();
        public string GetAllLtas() => Channel.GetAllLtas();
    }
}
