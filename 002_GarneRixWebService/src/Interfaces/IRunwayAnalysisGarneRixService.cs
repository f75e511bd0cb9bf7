/*
 * Wraps the runway-analysis service behind interfaces that callers use instead of the generated
 * client. A factory takes a user name and password and returns a disposable service object. Each
 * operation sends one request contract and returns the matching response type.
 */
using System;
using System.ServiceModel;
using GarneRixWebService.RunwayAnalysisGarneRixServiceReference;

namespace GarneRixWebService.Interfaces
{
    public interface IRunwayAnalysisGarneRixServiceFactory
    {
        IRunwayAnalysisGarneRixService GetRunwayAnalysisGarneRixService(string userName, string passWord);
    }

    public interface IRunwayAnalysisGarneRixService : IDisposable
    {
        string RunwayAnalysisGarneRixServiceEndpoint { get; }
        IClientChannel RunwayAnalysisGarneRixServiceInnerChannel { get; }
        bool AddLogMessages(LogRequest request);
        RWAResponse GetLandingRunwayAnalysis(LandingRWARequest request);
        RWAResponse GetRunwayAnalysis(RWARequest request);
        RWAResponse GetRunwayAnalysisReport(ReportRWARequest request);
        StatusResponse GetRunwayAnalysisStatus(StatusRequest request);
        /// <summary>
        /// Takes the same ReportRWARequest as GetRunwayAnalysisReport but returns the bare
        /// calculation result rather than an RWAResponse.
        /// </summary>
        RWACalculationResult GetRunwayAnalysisTLR(ReportRWARequest request);
        RWAResponse GetTakeOffRunwayAnalysis(TakeOffRWARequest request);
        /// <summary>
        /// Shares StatusRequest, keyed by FlightSpecGuid, with GetRunwayAnalysisStatus.
        /// </summary>
        AdvancedInitResponse GetValuesInitilzeGarneRixUI(StatusRequest request);
        AdvancedResultResponse SetCalculationResult(AdvancedResultRequest request);
    }
}
