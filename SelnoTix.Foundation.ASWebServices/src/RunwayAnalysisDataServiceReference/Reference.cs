// Client proxy of the runway-analysis data service (APG's side of runway analysis): whether an
// account has an active APG integration, and the stored report of a flight's airport.
namespace SelnoTix.Foundation.ASWebServices.RunwayAnalysisDataServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/runwayanalysisdata")]
    public interface IRunwayAnalysisData
    {
        [OperationContract]
        bool HasActiveIntegration(RunwayAnalysisDataRequest request);

        /// <summary>The report's bytes, empty when the service holds none.</summary>
        [OperationContract]
        byte[] GetFlightReport(RunwayAnalysisDataRequest request);
    }

    public class RunwayAnalysisDataClient : ClientBase<IRunwayAnalysisData>, IRunwayAnalysisData
    {
        public RunwayAnalysisDataClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public bool HasActiveIntegration(RunwayAnalysisDataRequest request) => Channel.HasActiveIntegration(request);

        public byte[] GetFlightReport(RunwayAnalysisDataRequest request) => Channel.GetFlightReport(request);
    }

    [DataContract]
    public class RunwayAnalysisDataRequest
    {
        [DataMember] public string CustomerName { get; set; }
        [DataMember] public string UserName { get; set; }
        [DataMember] public string Password { get; set; }
        [DataMember] public Guid Gufi { get; set; }
        [DataMember] public string ReportType { get; set; }
    }
}
