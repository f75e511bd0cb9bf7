// Stand-in for the suite's back-end web services, which can't be had here: every SOAP service that Main
// hosts below (BasicHttpBinding, the contracts of SelnoTix.Foundation.ASWebServices, GarneRixWebService
// and 045's ReportingService: control panel, crew briefing user, customer code (licence), token (sign-in),
// error feedback, telemetry, GarneRix runway analysis, crew-briefing feeds, charts, PDFs, RAIM, EROPS,
// scheduled flights, terrain, border intersection, AMEXSY flight messages, route generation, MEL data,
// flight-plan validation, runway selection, risk assessment, CFMU routes, flight registration, APG's runway-analysis
// data and performance (PerfSVC) services, ...), and
// the web configurations API, the routes-fetcher API and the risk assessment PDFs (plain HTTP, with the
// settings providers' configuration API). It answers from the request and
// from the data files in data/; what callers send is kept in data/records/. The licence server
// always refuses, the sign-in service gives any named user a token.
//
// Start: mono ASWebServicesStandIn.exe [port] [data folder]   (defaults: 8740, data/ beside the exe)
using System;
using System.IO;
using System.ServiceModel;
using System.Threading;
using ASRaimPrediction.ReportingService;
using GarneRixWebService.RunwayAnalysisGarneRixServiceReference;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using SelnoTix.Foundation.ASWebServices.ControlPanelServiceReference;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference;
using SelnoTix.Foundation.ASWebServices.CustomerCodeServiceReference;
using SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference;
using SelnoTix.Foundation.ASWebServices.ErrorFeedbackServiceReference;
using SelnoTix.Foundation.ASWebServices.FlightInfoPDFServiceReference;
using SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;
using SelnoTix.Foundation.ASWebServices.RSChartsServiceReference;
using SelnoTix.Foundation.ASWebServices.TelemetryServiceReference;
using SelnoTix.Foundation.ASWebServices.TokenServiceReference;

namespace ASWebServicesStandIn
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            // Each host's channel loops wait on pool threads (about 70 in all); with a minimum below that, the last of them and
            // the requests wait until the pool adds threads, which on a busy machine can take a minute.
            ThreadPool.SetMinThreads(128, 128);
            int port = args.Length > 0 ? int.Parse(args[0]) : 8740;
            string dataFolder = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data");
            var data = new DataFiles(dataFolder);
            string baseAddress = "http://127.0.0.1:" + port + "/";

            Host<IControlPanel>(new ControlPanelStandIn(data), baseAddress + "ControlPanelService");
            Host<ICrewBriefingUser>(new CrewBriefingUserStandIn(data), baseAddress + "CrewBriefingUserService");
            Host<ICustomerCode>(new CustomerCodeStandIn(), baseAddress + "CustomerCodeService");
            var tokens = new TokenStandIn();
            Host<IToken>(tokens, baseAddress + "TokenService");
            Host<IErrorFeedback>(new ErrorFeedbackStandIn(data), baseAddress + "ErrorFeedbackService");
            Host<ITelemetry>(new TelemetryStandIn(data), baseAddress + "TelemetryService");
            Host<IRWAService>(new RunwayAnalysisStandIn(data), baseAddress + "RunwayAnalysisGarneRixService");
            Host<IPPSToCrewBriefing>(new PPSToCrewBriefingStandIn(data), baseAddress + "PPSToCrewBriefingService");
            Host<IRSCharts>(new RSChartsStandIn(data), baseAddress + "RSChartsService");
            Host<IFlightInfoPDF>(new FlightInfoPDFStandIn(data), baseAddress + "FlightInfoPDFService");
            Host<IReportingService>(new RaimReportingStandIn(), baseAddress + "ReportingService");
            Host<IEROPSAltsSpecifier>(new EROPSAltsSpecifierStandIn(data), baseAddress + "EROPSAltsSpecifierService");
            Host<ILegacyScheduledFlight>(new LegacyScheduledFlightStandIn(data), baseAddress + "LegacyScheduledFlightService");
            Host<SelnoTix.Foundation.ASWebServices.EnrouteTerrainAnalysisServiceReference.IEnrouteTerrainAnalysisService>(new EnrouteTerrainAnalysisStandIn(data), baseAddress + "EnrouteTerrainAnalysisService");
            Host<SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference.IBorderIntersection>(new BorderIntersectionStandIn(data), baseAddress + "BorderIntersectionService");
            Host<IAMEXSY>(new AMEXSYStandIn(data), baseAddress + "AMEXSYService");
            Host<ASDocumentUpload.IDocumentUploadService>(new DocumentUploadStandIn(), baseAddress + "DocumentUpload_131025/DocumentUploadService.svc");
            Host<SelnoTix.Foundation.ASWebServices.PPSDocumentUploadServiceReference.IPPSDocumentUpload>(new PPSDocumentUploadStandIn(data), baseAddress + "PPSDocumentUploadService");
            Host<SelnoTix.Foundation.ASWebServices.CrewBriefingUploadedDocumentsServiceReference.ICrewBriefingUploadedDocuments>(new CrewBriefingUploadedDocumentsStandIn(data), baseAddress + "CrewBriefingUploadedDocumentsService");
            Host<SelnoTix.Foundation.ASWebServices.WXDataServiceReference.IWXData>(new WXDataStandIn(data), baseAddress + "WXDataService");
            Host<SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference.IGenerateRouteService>(new GenerateRouteStandIn(data), baseAddress + "GenerateRouteService");
            Host<SelnoTix.Foundation.ASWebServices.MelDataServiceReference.IMelDataService>(new MelDataStandIn(data), baseAddress + "MelDataService");
            Host<SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference.IFlightPlanValidationAndRouteAssistance>(new FlightPlanValidationStandIn(data), baseAddress + "FlightPlanValidationService");
            Host<SelnoTix.Foundation.ASWebServices.RunwaySelectionServiceReference.IRunwaySelection>(new RunwaySelectionStandIn(data), baseAddress + "RunwaySelectionService");
            var riskAssessment = new RiskAssessmentStandIn(data, baseAddress, "http://*:" + port + "/RiskAssessmentFiles/");
            Host<SelnoTix.Foundation.ASWebServices.RiskAssessmentServiceReference.IRiskAssessment>(riskAssessment, baseAddress + "RiskAssessmentService");
            riskAssessment.Start();
            Host<SelnoTix.Foundation.ASWebServices.CFMURouteServiceReference.ICFMURouteService>(new CFMURouteStandIn(data), baseAddress + "CFMURouteService");
            Host<SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference.IRetrieveScheduledFlight>(new RetrieveScheduledFlightStandIn(data), baseAddress + "RetrieveScheduledFlightService");
            Host<SelnoTix.Foundation.ASWebServices.ScheduledFlightServiceReference.IScheduledFlight>(new ScheduledFlightUploadStandIn(data), baseAddress + "ScheduledFlightService");
            Host<SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference.IFlightRegistration>(new FlightRegistrationStandIn(data), baseAddress + "FlightRegistrationService");
            new RoutesFetcherStandIn(data, "http://*:" + port + "/RoutesFetcher/").Start();
            Host<SelnoTix.Foundation.ASWebServices.USRouteServiceReference.IUSRoute>(new USRouteStandIn(data), baseAddress + "USRouteService");
            Host<SelnoTix.Foundation.ASWebServices.GoogleEarthFlightServiceReference.IGoogleEarthFlight>(new GoogleEarthFlightStandIn(data), baseAddress + "GoogleEarthFlightService");
            Host<SelnoTix.Foundation.ASWebServices.RunwayAnalysisDataServiceReference.IRunwayAnalysisData>(new RunwayAnalysisDataStandIn(data), baseAddress + "RunwayAnalysisDataService");
            new APGPerformanceStandIn("http://*:" + port + "/MobilePerform4/").Start();
            new WebConfigurationsStandIn(data, tokens, "http://*:" + port + "/WebConfigurations/").Start();
            new LiveUpdateStandIn(data, "http://*:" + port + "/LiveUpdate/").Start();
            new UploadedDocumentsViewerStandIn(data, "http://*:" + port + "/UploadedDocumentsViewer/").Start();

            // The hosts open their channels in the background, so the first request to each waits until it answers
            // (400 while its address is not yet taken): each is asked here, before the "listening" line that callers wait for.
            foreach (string address in s_Addresses)
                for (int i = 0; i < 1200 && !Answers(address); i++)
                    Thread.Sleep(100);
            Console.WriteLine("Stand-in back-end listening on " + baseAddress + " (data: " + data.Folder + ")");
            Thread.Sleep(Timeout.Infinite);
        }

        private static readonly System.Collections.Generic.List<string> s_Addresses = new System.Collections.Generic.List<string>();

        private static bool Answers(string address)
        {
            try
            {
                using (var client = new System.Net.WebClient())
                    client.DownloadString(address);
                return true;
            }
            catch (System.Net.WebException ex)
            {
                return ex.Response is System.Net.HttpWebResponse response && response.StatusCode != System.Net.HttpStatusCode.BadRequest;
            }
        }

        private static void Host<TContract>(object singleton, string address)
        {
            s_Addresses.Add(address);
            var binding = new BasicHttpBinding { MaxReceivedMessageSize = int.MaxValue };
            var host = new ServiceHost(singleton);
            host.AddServiceEndpoint(typeof(TContract), binding, address);
            host.Open();
        }
    }
}
