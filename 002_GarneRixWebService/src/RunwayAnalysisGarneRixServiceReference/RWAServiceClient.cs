// The client half of the runway-analysis service reference: the service contract IRWAService, its
// client RWAServiceClient, and the data contracts that Reference.cs and the callers name.
namespace GarneRixWebService.RunwayAnalysisGarneRixServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    internal static class RWANamespaces
    {
        internal const string Contract = "http://selnotix.rwaservices.datacontract/2014/08";
        internal const string Entities = "http://schemas.datacontract.org/2004/07/SelnoTix.RWAServices.DataContracts";
        internal const string Service = "http://selnotix.rwaservices/2014/08";
    }

    [DataContract(Namespace = RWANamespaces.Entities)]
    public class Weight
    {
        [DataMember] public double Value { get; set; }
        [DataMember] public string Unit { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Entities)]
    public class Time
    {
        [DataMember] public double Value { get; set; }
        [DataMember] public string Unit { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Entities)]
    public class Pressure
    {
        [DataMember] public double Value { get; set; }
        [DataMember] public string Unit { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Entities)]
    public class Speed
    {
        [DataMember] public double Value { get; set; }
        [DataMember] public string Unit { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Entities)]
    public class Airport
    {
        [DataMember] public string ICAO { get; set; }
        [DataMember] public string Runway { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Entities)]
    public class Aircraft
    {
        [DataMember] public string Registration { get; set; }
        [DataMember] public string AircraftType { get; set; }
        [DataMember] public Weight TakeOffWeight { get; set; }
        [DataMember] public Weight LandingWeight { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Entities)]
    public class User
    {
        [DataMember] public string UserName { get; set; }
        [DataMember] public string AccountICAO { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Entities)]
    public class WeatherConditions
    {
        [DataMember] public Pressure QNH { get; set; }
        [DataMember] public int WindDirection { get; set; }
        [DataMember] public Speed WindSpeed { get; set; }
        [DataMember] public int WindComponent { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Entities)]
    public class AirportCalculationResult
    {
        [DataMember] public string AirportICAOId { get; set; }
        [DataMember] public string Flap { get; set; }
        [DataMember] public string Kind { get; set; }
        [DataMember] public string LimitCode { get; set; }
        [DataMember] public Weight MaxWeight { get; set; }
        [DataMember] public string Runway { get; set; }
        [DataMember] public string SolutionID { get; set; }
        [DataMember] public WeatherConditions Weather { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class RWACalculationResult
    {
        [DataMember] public Guid FlightSpecGuid { get; set; }
        [DataMember] public AirportCalculationResult[] AirportResultList { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class LandingRWARequest : RWARequest
    {
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class TakeOffRWARequest : RWARequest
    {
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class ReportRWARequest
    {
        [DataMember] public Guid FlightSpecGuid { get; set; }
        [DataMember] public string ProviderType { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class RWAResponse
    {
        [DataMember] public Guid FlightSpecGuid { get; set; }
        [DataMember] public string Status { get; set; }
        [DataMember] public string ErrorMessage { get; set; }
        [DataMember] public string Report { get; set; }
        [DataMember] public RWACalculationResult CalculationResult { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class StatusRequest
    {
        [DataMember] public Guid FlightSpecGuid { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class StatusResponse
    {
        [DataMember] public Guid FlightSpecGuid { get; set; }
        [DataMember] public string Status { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class LogRequest
    {
        [DataMember] public Guid Gufi { get; set; }
        [DataMember] public string Icao { get; set; }
        [DataMember] public string LogType { get; set; }
        [DataMember] public string Message { get; set; }
        [DataMember] public Guid LogLink { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class AdvancedInitResponse
    {
        [DataMember] public int FlightPlanAnalysisId { get; set; }
        [DataMember] public string AirlineIcao { get; set; }
        [DataMember] public string GarneRixSystemCode { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class AdvancedResultRequest
    {
        [DataMember] public Guid FlightSpecGuid { get; set; }
        [DataMember] public string ProviderType { get; set; }
        [DataMember] public AirportCalculationResult[] AirportResultList { get; set; }
    }

    [DataContract(Namespace = RWANamespaces.Contract)]
    public class AdvancedResultResponse
    {
        [DataMember] public bool IsValid { get; set; }
        [DataMember] public string Error { get; set; }
    }

    [ServiceContract(Namespace = RWANamespaces.Service, ConfigurationName = "RunwayAnalysisGarneRixServiceReference.IRWAService")]
    public interface IRWAService
    {
        [OperationContract] RWAResponse GetRunwayAnalysis(RWARequest request);
        [OperationContract] RWAResponse GetLandingRunwayAnalysis(LandingRWARequest request);
        [OperationContract] RWAResponse GetTakeOffRunwayAnalysis(TakeOffRWARequest request);
        [OperationContract] RWAResponse GetRunwayAnalysisReport(ReportRWARequest request);
        [OperationContract] RWACalculationResult GetRunwayAnalysisTLR(ReportRWARequest request);
        [OperationContract] StatusResponse GetRunwayAnalysisStatus(StatusRequest request);
        [OperationContract] AdvancedInitResponse GetValuesInitilzeGarneRixUI(StatusRequest request);
        [OperationContract] AdvancedResultResponse SetCalculationResult(AdvancedResultRequest request);
        [OperationContract] bool AddLogMessages(LogRequest request);
    }

    public class RWAServiceClient : ClientBase<IRWAService>, IRWAService
    {
        public RWAServiceClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public RWAResponse GetRunwayAnalysis(RWARequest request) => Channel.GetRunwayAnalysis(request);
        public RWAResponse GetLandingRunwayAnalysis(LandingRWARequest request) => Channel.GetLandingRunwayAnalysis(request);
        public RWAResponse GetTakeOffRunwayAnalysis(TakeOffRWARequest request) => Channel.GetTakeOffRunwayAnalysis(request);
        public RWAResponse GetRunwayAnalysisReport(ReportRWARequest request) => Channel.GetRunwayAnalysisReport(request);
        public RWACalculationResult GetRunwayAnalysisTLR(ReportRWARequest request) => Channel.GetRunwayAnalysisTLR(request);
        public StatusResponse GetRunwayAnalysisStatus(StatusRequest request) => Channel.GetRunwayAnalysisStatus(request);
        public AdvancedInitResponse GetValuesInitilzeGarneRixUI(StatusRequest request) => Channel.GetValuesInitilzeGarneRixUI(request);
        public AdvancedResultResponse SetCalculationResult(AdvancedResultRequest request) => Channel.SetCalculationResult(request);
        public bool AddLogMessages(LogRequest request) => Channel.AddLogMessages(request);
    }
}
