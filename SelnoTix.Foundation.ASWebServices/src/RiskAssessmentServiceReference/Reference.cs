// Client proxy of the risk assessment service: a flight's airports, times, waypoints and
// aircraft give the page of its risk assessment (with the embed key and token of that
// assessment), and with that key and token the link of its PDF.
namespace SelnoTix.Foundation.ASWebServices.RiskAssessmentServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using SelnoTix.Foundation.ASWebServices.Services.RiskAssessmentService;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/riskassessment")]
    public interface IRiskAssessment
    {
        [OperationContract]
        RiskAssessmentUriReply GetRiskAssessmentUri(RiskAssessmentRequest request);

        /// <summary>The download link of the PDF of the assessment that Token and Embed_key name.</summary>
        [OperationContract]
        string GetRiskAssessmentLink(RiskAssessmentRequest request);
    }

    public class RiskAssessmentClient : ClientBase<IRiskAssessment>, IRiskAssessment
    {
        public RiskAssessmentClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public RiskAssessmentUriReply GetRiskAssessmentUri(RiskAssessmentRequest request) => Channel.GetRiskAssessmentUri(request);

        public string GetRiskAssessmentLink(RiskAssessmentRequest request) => Channel.GetRiskAssessmentLink(request);
    }

    [DataContract]
    public class RiskAssessmentRequest
    {
        [DataMember] public string Login { get; set; }
        [DataMember] public string Password { get; set; }
        [DataMember] public string Token { get; set; }
        [DataMember] public string Embed_key { get; set; }
        [DataMember] public string DepartureIcao { get; set; }
        [DataMember] public string DestinationIcao { get; set; }
        [DataMember] public WayPoint[] WayPoints { get; set; }
        [DataMember] public DateTime StartTime { get; set; }
        [DataMember] public DateTime EndTime { get; set; }
        [DataMember] public string TailNumber { get; set; }
        [DataMember] public string FlightNumber { get; set; }
        [DataMember] public string[] AlternateAirports { get; set; }
    }

    [DataContract]
    public class RiskAssessmentUriReply
    {
        [DataMember] public string Uri { get; set; }
        [DataMember] public string Embed_key { get; set; }
        [DataMember] public string Token { get; set; }
    }
}
