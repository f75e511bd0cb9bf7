namespace ASRaimPrediction.ReportingService {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="GpsReceiverType", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.Domain.RaimPrediction.DW" +
        "International")]
    public enum GpsReceiverType : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item129 = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item145_146 = 1,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RaimAlgorithmType", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.Domain.RaimPrediction.DW" +
        "International")]
    public enum RaimAlgorithmType : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        FD = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        FDE = 1,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RouteType", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.Domain.RaimPrediction.Me" +
        "diator")]
    public enum RouteType : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Destination = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Alternate1 = 1,

        [System.Runtime.Serialization.EnumMemberAttribute()]
        Alternate2 = 2,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ReportingService.IReportingService")]
    public interface IReportingService
    {

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IReportingService/GetDWIRaimPredictionSummary", ReplyAction="http://tempuri.org/IReportingService/GetDWIRaimPredictionSummaryResponse")]
        byte[] GetDWIRaimPredictionSummary(string templateName, ASRaimPrediction.ReportingService.DWIRequest request);
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="DWIRequest", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.Domain.RaimPrediction.DW" +
        "International")]
    public partial class DWIRequest : object {
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ASRaimPrediction.ReportingService.RaimAlgorithmType Algorithm { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ASRaimPrediction.ReportingService.RequestAirport[] Airports { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool BaroAided { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Customer { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double DefaultRNP { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string FlightId { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int IntervalMinutes { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int MaskAngle { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ASRaimPrediction.ReportingService.OffsetRequest Offsets { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Password { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ASRaimPrediction.ReportingService.GpsReceiverType Receiver { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ASRaimPrediction.ReportingService.RequestRoute[] Routes { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool SelectiveAvailability { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string TailNumber { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool TestMode { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string User { get; set; }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="OffsetRequest", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.Domain.RaimPrediction.DW" +
        "International")]
    public partial class OffsetRequest : object {
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Count { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public int Minutes { get; set; }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RequestAirport", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.Domain.RaimPrediction.DW" +
        "International")]
    public partial class RequestAirport : object {
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime DepartureTime { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double ElevationFeet { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double Latitude { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double Longitude { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double MinutesFromDeparture { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Name { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double RNP { get; set; }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RequestRoute", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.Domain.RaimPrediction.Me" +
        "diator")]
    public partial class RequestRoute : object {
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Departure { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Destination { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ASRaimPrediction.ReportingService.RouteType Type { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ASRaimPrediction.ReportingService.RequestPointListOfRequestPointLaPHntow Waypoints { get; set; }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RequestPointListOfRequestPointLaPHntow", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.Domain.RaimPrediction.Me" +
        "diator")]
    public partial class RequestPointListOfRequestPointLaPHntow : object {
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime DepartureTime { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ASRaimPrediction.ReportingService.RequestPoint[] Points { get; set; }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RequestPoint", Namespace="http://schemas.datacontract.org/2004/07/SelnoTix.Domain.RaimPrediction.Me" +
        "diator")]
    public partial class RequestPoint : object {
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double ElevationFeet { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double Latitude { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double Longitude { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double MinutesFromDeparture { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Name { get; set; }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public double RNP { get; set; }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class ReportingServiceClient : System.ServiceModel.ClientBase<ASRaimPrediction.ReportingService.IReportingService>, ASRaimPrediction.ReportingService.IReportingService {
        
        public ReportingServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public byte[] GetDWIRaimPredictionSummary(string templateName, ASRaimPrediction.ReportingService.DWIRequest request) {
            return base.Channel.GetDWIRaimPredictionSummary(templateName, request);
        }
    }
}
