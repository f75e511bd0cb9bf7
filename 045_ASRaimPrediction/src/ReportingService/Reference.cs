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
}
