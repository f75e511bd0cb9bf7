/*
 * Exercises the facade, factories and container behind the runway analysis web service. It covers
 * registering an endpoint and getting a client bound to it, and the error when no URL can be
 * found. It also covers disposing a client whose call failed, turning proxy settings given as text
 * into the process-wide default proxy, and the container's error for a channel type that has no
 * factory. The tests share the facade's static registrations, so the collection attribute keeps
 * them from running in parallel with the other factory tests.
 */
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
        [Fact]
        public void RegisteredEndpointGivesAClientForIt()
        {
            string url = StandIn.Url("RunwayAnalysisGarneRixService");
            // Registration reports success with true; the registered URL is what the client handed
            // out later reports as its endpoint.
            Assert.True(WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService(url));

            using (var service = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService("pilot1", "secret1"))
                Assert.Equal(url, service.RunwayAnalysisGarneRixServiceEndpoint);
        }

        [Fact]
        public void RegisterWithoutUrlOrAppSettingThrows()
        {
            // With no argument and no configured fallback, registration throws a base Exception
            // whose message names the missing URL.
            var missing = Assert.Throws<Exception>(() => WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService());
            Assert.Equal("The URL for the RunwayAnalysisGarneRix Service is missing", missing.Message);
        }

        [Fact]
        public void DisposeAbortsAClientFaultedByAnUnreachableService()
        {
            // The loopback endpoint is expected to be unreachable; ThrowsAny accepts any
            // CommunicationException subclass the failed call raises.
            WebServiceFactoryFacade.RegisterRunwayAnalysisGarneRixService("http://127.0.0.1:1/RunwayAnalysisGarneRixService");
            var service = WebServiceFactoryFacade.GetRunwayAnalysisGarneRixService("pilot1", "secret1");

            Assert.ThrowsAny<CommunicationException>(() => service.GetRunwayAnalysisStatus(new StatusRequest()));
            // After a failed call Dispose must still bring the channel to Closed; a faulted WCF
            // channel reaches that state only through Abort, since Close would throw.
            service.Dispose();
            Assert.Equal(CommunicationState.Closed, service.RunwayAnalysisGarneRixServiceInnerChannel.State);
        }

        [Fact]
        public void ProxySettingsAreReadFromTheirTextsAndSetTheProcessProxy()
        {
            var proxy = new WebServiceProxySpecification { ProxyAddress = "127.0.0.1", ProxyPort = 80, ProxyUser = "u", ProxyPassword = "p" };
            proxy.SetProxyMode("yes");
            // An unparsable port text such as "x1" leaves the port at 80, as the next assert
            // checks; "3128" then replaces it.
            proxy.SetProxyPort("x1");
            proxy.SetUseProxyAuthentication("YES");
            Assert.Equal(80, proxy.ProxyPort);
            proxy.SetProxyPort("3128");

            // Creating a client overwrites the process-wide WebRequest.DefaultWebProxy, so the
            // previous value is saved here and restored in finally to leave other tests
            // unaffected.
            IWebProxy before = WebRequest.DefaultWebProxy;
            try
            {
                var specification = new WebServiceSpecification { Url = StandIn.Url("x"), TimeOut = 1000, WebServiceProxySpecification = proxy };
                // Only creating the client matters here, because that step applies the proxy
                // specification; the client itself is discarded.
                new RunwayAnalysisGarneRixServiceFactory(specification).CreateWebServiceClient();

                var used = Assert.IsType<WebProxy>(WebRequest.DefaultWebProxy);
                // The proxy address combines ProxyAddress with the parsed port, and the
                // credentials come from ProxyUser and ProxyPassword.
                Assert.Equal("http://127.0.0.1:3128/", used.Address.ToString());
                Assert.Equal("u", ((NetworkCredential)used.Credentials).UserName);
            }
            finally
            {
                WebRequest.DefaultWebProxy = before;
            }

            // Besides the enabled mode, "Auto" maps to AutoProxy and "no" maps to None.
            proxy.SetProxyMode("Auto");
            Assert.Equal(WebServiceProxyMode.AutoProxy, proxy.ProxyMode);
            proxy.SetProxyMode("no");
            Assert.Equal(WebServiceProxyMode.None, proxy.ProxyMode);
        }

        [Fact]
        public void FactoryOfAChannelNeverAddedIsReportedMissing()
        {
            // Factories are looked up by channel interface type; asking for one never added
            // throws, and the message carries the interface's full name.
            var missing = Assert.Throws<Exception>(() => WebServiceFactoryContainer.GetFactory<IRWAService>());
            Assert.Contains("GarneRixWebService.RunwayAnalysisGarneRixServiceReference.IRWAService", missing.Message);
        }
    }
}
