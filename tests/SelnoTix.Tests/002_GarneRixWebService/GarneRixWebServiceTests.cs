using System;
using System.Linq;
using System.Net;
using System.ServiceModel;
using GarneRixWebService;
using GarneRixWebService.Interfaces;
using GarneRixWebService.RunwayAnalysisGarneRixServiceReference;
using GarneRixWebService.WebServiceFactory;
using GarneRixWebService.WebServiceSpecification;
using SelnoTix.Tests.ASWebServices;
using Xunit;

namespace SelnoTix.Tests.GarneRixWebService
{
    [Collection("WebServiceFactories")]
    public class GarneRixWebServiceTests
    {
        private static IRunwayAnalysisGarneRixService Service()
        {
            WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService(StandIn.Url("RunwayAnalysisGarneRixService"));
            return WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService("pilot1", "secret1");
        }

        private static RWARequest Request(Guid flight)
        {
            return new RWARequest { FlightLog = new RWAFlightLog { FlightSpecification = new RWAFlightSpecification { FlightSpecGuid = flight } } };
        }

        [Fact]
        public void RegisteredEndpointGivesAClientForIt()
        {
            string url = StandIn.Url("RunwayAnalysisGarneRixService");
            Assert.True(WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService(url));

            using (var service = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService("pilot1", "secret1"))
                Assert.Equal(url, service.RunwayAnalysisGarneRixServiceEndpoint);
        }

        [Fact]
        public void RegisterWithoutUrlOrAppSettingThrows()
        {
            var missing = Assert.Throws<Exception>(() => WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService());
            Assert.Equal("The URL for the RunwayAnalysisGarneRix Service is missing", missing.Message);
        }

        [Fact]
        public void RunwayAnalysisRequestIsQueuedAndItsStatusFollows()
        {
            var flight = Guid.NewGuid();
            using (var service = Service())
            {
                Assert.Equal("Queued", service.GetTakeOffRunwayAnalysis(new TakeOffRWARequest { FlightLog = Request(flight).FlightLog }).Status);
                Assert.Equal("Queued", service.GetRunwayAnalysisStatus(new StatusRequest { FlightSpecGuid = flight }).Status);
            }
        }

        [Fact]
        public void ResultsSetFromTheUiComeBackInTheReport()
        {
            var flight = Guid.NewGuid();
            using (var service = Service())
            {
                Assert.True(service.GetValuesInitilzeGarneRixUI(new StatusRequest { FlightSpecGuid = flight }).FlightPlanAnalysisId > 0);
                var result = new AirportCalculationResult { AirportICAOId = "ESSA", Runway = "19L", Flap = "5", LimitCode = "F", SolutionID = "42" };
                Assert.True(service.SetCalculationResult(new AdvancedResultRequest { FlightSpecGuid = flight, ProviderType = "GarneRix", AirportResultList = new[] { result } }).IsValid);

                var report = service.GetRunwayAnalysisReport(new ReportRWARequest { FlightSpecGuid = flight });
                Assert.Equal("Completed", report.Status);
                Assert.Equal("ESSA 19L 42", string.Join(",", report.CalculationResult.AirportResultList.Select(a => a.AirportICAOId + " " + a.Runway + " " + a.SolutionID)));
            }
        }

        [Fact]
        public void LogMessagesAreTakenByTheService()
        {
            var flight = Guid.NewGuid();
            using (var service = Service())
                Assert.True(service.AddLogMessages(new LogRequest { Gufi = flight, Icao = "SLX", LogType = "ReqResp", Message = "<AllaNorUIIn/>", LogLink = Guid.NewGuid() }));

            Assert.Contains(StandIn.Records("rwa-log"), l => l.StartsWith(flight + ";SLX;ReqResp"));
        }

        [Fact]
        public void DisposeAbortsAClientFaultedByAnUnreachableService()
        {
            WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService("http://127.0.0.1:1/RunwayAnalysisGarneRixService");
            var service = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService("pilot1", "secret1");

            Assert.ThrowsAny<CommunicationException>(() => service.GetRunwayAnalysisStatus(new StatusRequest()));
            service.Dispose();
            Assert.Equal(CommunicationState.Closed, service.RunwayAnalysisGarneRixServiceInnerChannel.State);
        }

        [Fact]
        public void ProxySettingsAreReadFromTheirTextsAndSetTheProcessProxy()
        {
            var proxy = new WebServiceProxySpecification { ProxyAddress = "127.0.0.1", ProxyPort = 80, ProxyUser = "u", ProxyPassword = "p" };
            proxy.SetProxyMode("yes");
            proxy.SetProxyPort("x1");
            proxy.SetUseProxyAuthentication("YES");
            Assert.Equal(80, proxy.ProxyPort);
            proxy.SetProxyPort("3128");

            IWebProxy before = WebRequest.DefaultWebProxy;
            try
            {
                var specification = new WebServiceSpecification { Url = StandIn.Url("x"), TimeOut = 1000, WebServiceProxySpecification = proxy };
                new RunwayAnalysisGarneRixServiceFactory(specification).CreateWebServiceClient();

                var used = Assert.IsType<WebProxy>(WebRequest.DefaultWebProxy);
                Assert.Equal("http://127.0.0.1:3128/", used.Address.ToString());
                Assert.Equal("u", ((NetworkCredential)used.Credentials).UserName);
            }
            finally
            {
                WebRequest.DefaultWebProxy = before;
            }

            proxy.SetProxyMode("Auto");
            Assert.Equal(WebServiceProxyMode.AutoProxy, proxy.ProxyMode);
            proxy.SetProxyMode("no");
            Assert.Equal(WebServiceProxyMode.None, proxy.ProxyMode);
        }

        [Fact]
        public void FactoryOfAChannelNeverAddedIsReportedMissing()
        {
            var missing = Assert.Throws<Exception>(() => WebServiceFactoryContainer.GetFactory<IRWAService>());
            Assert.Contains("GarneRixWebService.RunwayAnalysisGarneRixServiceReference.IRWAService", missing.Message);
        }
    }
}
