/*
 * Runs runway analyses through the GarneRix runway analysis web service, one service client per
 * call. Each method reads credentials from request.FlightSpec.User and gets a client from
 * WebServiceFactoryFacade inside a using block. It then translates the request with a matching
 * extension method, calls the service and translates the reply with a matching result translator.
 * Any exception is logged and becomes an ERWAResult carrying only ErrorText, or an empty airport
 * list for the status call, so failures are returned rather than thrown. The generated message id
 * appears only in log lines.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Translation;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter
{
    public class MRWAWebServiceAdapter : MRWAAdapter
    {
        static readonly ASLog log = ASLogManager.Instance.GetLogger(typeof(MRWAWebServiceAdapter));

        public MRWAWebServiceAdapter()
        {
        }

        /// <summary>
        /// Runway analysis via web service.
        /// </summary>
        public override IERWAResult CalculateRunwayAnalysis(IERWARequest request)
        {
            try
            {
                // Service credentials come from FlightSpec.User, while the names in the log come
                // from request.User. A null anywhere on these paths is reported with the same
                // connection error text.
                var usernameString = request.FlightSpec.User.UserNameString;
                var password = request.FlightSpec.User.Password;
                // The client is disposed when the block ends, including when the call throws,
                // before the catch below runs.
                using (var wsRunwayAnalysisService = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(usernameString, password))
                {
                    log.InfoFormat("Created Runway Analysis client for service at '{0}'.", wsRunwayAnalysisService.RunwayAnalysisGarneRixServiceEndpoint);
                    string userName = request.User.UserNameString;
                    string pPSName = request.User.CurrentAccount.Name;
                    string messageId = Guid.NewGuid().ToString();

                    // Each method pairs a request translator with its own result translator; the
                    // full analysis reply goes through TranslateToERWAResultBoth.
                    var rwaRequest = request.TranslateToWebServiceRequest();
                    log.InfoFormat("Invoking GetRunwayAnalysis for MessageId='{0}' using Username={1}, PPSName={2}.", messageId, userName, pPSName);
                    var result=wsRunwayAnalysisService.GetRunwayAnalysis(rwaRequest);
                    return result.TranslateToERWAResultBoth(request);
                }
            }
            catch (Exception e)
            {
                log.CriticalError(e.ToString(), e);
                // The result holds only the error text, so callers must check ErrorText to tell a
                // failure from an analysis.
                return new ERWAResult { ErrorText = "Error connecting to SELNOTIX web service. See log file for information." };
            }

        }

        public override IERWAResult CalculateLandingRunwayAnalysis(IERWARequest request)
        {
            try
            {
                var usernameString = request.FlightSpec.User.UserNameString;
                var password = request.FlightSpec.User.Password;
                using (var wsRunwayAnalysisService = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(usernameString, password))
                {
                    log.InfoFormat("Created Landing Runway Analysis client for service at '{0}'.", wsRunwayAnalysisService.RunwayAnalysisGarneRixServiceEndpoint);
                    string userName = request.User.UserNameString;
                    string pPSName = request.User.CurrentAccount.Name;
                    string messageId = Guid.NewGuid().ToString();

                    // The landing variant uses the landing request translator,
                    // GetLandingRunwayAnalysis and TranslateToERWAResultLanding.
                    var rwaRequest = request.TranslateToWebServiceLandingRequest();

                    log.InfoFormat("Invoking GetLandingRunwayAnalysis for MessageId='{0}' using Username={1}, PPSName={2}.", messageId, userName, pPSName);
                    var result = wsRunwayAnalysisService.GetLandingRunwayAnalysis(rwaRequest);
                    return result.TranslateToERWAResultLanding(request);
                    

                }
            }
            catch (Exception e)
            {
                log.CriticalError(e.ToString(), e);
                return new ERWAResult { ErrorText = "Error connecting to SELNOTIX web service. See log file for information." };
            }
        }

        public override IERWAResult CalculateTakeoffRunwayAnalysis(IERWARequest request)
        {
            try
            {
                var usernameString = request.FlightSpec.User.UserNameString;
                var password = request.FlightSpec.User.Password;
                using (var wsRunwayAnalysisService = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(usernameString, password))
                {
                    log.InfoFormat("Created Takeoff Runway Analysis client for service at '{0}'.", wsRunwayAnalysisService.RunwayAnalysisGarneRixServiceEndpoint);
                    string userName = request.User.UserNameString;
                    string pPSName = request.User.CurrentAccount.Name;
                    string messageId = Guid.NewGuid().ToString();

                    // The takeoff variant uses the takeoff request translator,
                    // GetTakeOffRunwayAnalysis and TranslateToERWAResultTakeoff.
                    var rwaRequest = request.TranslateToWebServiceTakeoffRequest();
                    log.InfoFormat("Invoking GetTakeOffRunwayAnalysis for MessageId='{0}' using Username={1}, PPSName={2}.", messageId, userName, pPSName);

                    var result = wsRunwayAnalysisService.GetTakeOffRunwayAnalysis(rwaRequest);
                    return result.TranslateToERWAResultTakeoff(request);
                }
            }
            catch (Exception e)
            {
                log.CriticalError(e.ToString());
                return new ERWAResult { ErrorText = "Error connecting to SELNOTIX web service. See log file for information." };
            }
        }

        public override IERWAResult CalculateTLRRunwayAnalysis(IERWARequest request)
        {

            try
            {
                // Unlike the other methods, the user name is read through UserName.UserName rather
                // than UserNameString.
                var usernameString = request.FlightSpec.User.UserName.UserName;
                var password = request.FlightSpec.User.Password;
                using (var wsRunwayAnalysisService = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(usernameString, password))
                {
                    log.InfoFormat("Created request for report Runway Analysis client for service at '{0}'.", wsRunwayAnalysisService.RunwayAnalysisGarneRixServiceEndpoint);
                    GarneRixWebService.RunwayAnalysisGarneRixServiceReference.RWAResponse rwaResponse;
                    // OperationContextScope makes the service's inner channel the current
                    // operation context for the call inside the block. rwaResponse is declared
                    // outside the block so it can be translated after the scope is disposed.
                    using (new System.ServiceModel.OperationContextScope(wsRunwayAnalysisService.RunwayAnalysisGarneRixServiceInnerChannel))
                    {
                        string userName = request.User.UserNameString;
                        string pPSName = request.User.CurrentAccount.Name;
                        string messageId = Guid.NewGuid().ToString();

                        // Builds the same report request as GetReport, but sends it to
                        // GetRunwayAnalysisReport and translates the reply with
                        // TranslateToERWAResultTLR.
                        var rwaRequest = request.TranslateToWebServiceReportRequest();
                        log.InfoFormat("Invoking GetRunwayAnalysisReport for MessageId='{0}' using Username={1}, PPSName={2}.", messageId, userName, pPSName);
                        rwaResponse = wsRunwayAnalysisService.GetRunwayAnalysisReport(rwaRequest);

                    }

                    return rwaResponse.TranslateToERWAResultTLR(request);

                }
            }
            catch (Exception e)
            {
                log.CriticalError(e.ToString());
                return new ERWAResult { ErrorText = "Error connecting to SELNOTIX web service. See log file for information." };
            }
        }

        public override IERWAResult GetReport(IERWARequest request)
        {

            try
            {
                var usernameString = request.FlightSpec.User.UserNameString;
                var password = request.FlightSpec.User.Password;
                using (var wsRunwayAnalysisService = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(usernameString, password))
                {
                    log.InfoFormat("Created request for report Runway Analysis client for service at '{0}'.", wsRunwayAnalysisService.RunwayAnalysisGarneRixServiceEndpoint);

                    string userName = request.User.UserNameString;
                    string pPSName = request.User.CurrentAccount.Name;
                    string messageId = Guid.NewGuid().ToString();

                    // Builds the report request as CalculateTLRRunwayAnalysis does, but calls
                    // GetRunwayAnalysisTLR without an operation context scope and translates the
                    // reply with TranslateToERWAResultPolling.
                    var rwaRequest = request.TranslateToWebServiceReportRequest();
                    log.InfoFormat("Invoking GetRunwayAnalysisTLR for MessageId='{0}' using Username={1}, PPSName={2}.", messageId, userName, pPSName);
                    var rwaResponse = wsRunwayAnalysisService.GetRunwayAnalysisTLR(rwaRequest);
                    return rwaResponse.TranslateToERWAResultPolling(request);

                }
            }
            catch (Exception e)
            {
                log.CriticalError(e.ToString());
                return new ERWAResult { ErrorText = "Error connecting to SELNOTIX web service. See log file for information." };
            }
        }

        /// <summary>
        /// Returns the airports from the status call. On any failure it returns an empty list,
        /// which the caller cannot tell apart from a status with no airports.
        /// </summary>
        public override IList<IAirport> GetRunwayAnalysisStatus(IERWARequest request)
        {
            try
            {
                var usernameString = request.FlightSpec.User.UserNameString;
                var password = request.FlightSpec.User.Password;
                using (var wsRunwayAnalysisService = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService(usernameString, password))
                {
                    log.InfoFormat("Created request for report Runway Analysis client for service at '{0}'.", wsRunwayAnalysisService.RunwayAnalysisGarneRixServiceEndpoint);
                    var rwaRequest = request.TranslateToWebServiceStatusRequest();
                    // Unlike the other methods, this log line carries no message id or user.
                    log.InfoFormat("Invoking GetRunwayAnalysisStatus");
                    var rwaResponse = wsRunwayAnalysisService.GetRunwayAnalysisStatus(rwaRequest);
                    return rwaResponse.TranslateToERWAResultStatus(request);
                }
            }
            catch (Exception e)
            {
                log.CriticalError(e.ToString());
                return new List<IAirport>();
            }
        }
    }
}
