using System;
using System.IO;
using System.Net;
using System.Text;
using SelnoTix.AcuKwikViewer;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.AcuKwikViewer
{
    [Collection(Installation.Collection)]
    public class AcuKwikViewerTests
    {
        // IATA codes become ICAO codes through the airport manager, other lengths are dropped; the
        // control-panel service's link for the user and codes is fetched into the view's document.
        [Fact]
        public void TheCodesBecomeTheDocumentOfTheServicesLink()
        {
            using (var installation = new Installation(Nav2.ConnectionString, "PILOT1"))
            {
                Directory.CreateDirectory(Path.Combine(installation.AccountPath, "ASNotepad"));
                File.WriteAllText(Path.Combine(installation.AccountPath, "ASNotepad", "userapt.csv"), "ID;Name;Lat;Lon;Var;Elev;RwyL;Iata;Remarks;Fir\r\n");
                Directory.CreateDirectory(Path.Combine(installation.AccountPath, "CUSTOMNAV"));
                File.WriteAllText(Path.Combine(installation.AccountPath, "CUSTOMNAV", "usernav.csv"), "Ident;Icao;Freq;Lat;Lon;Var;Type;Name;X;Comment\r\n");
                // The user's airports are loaded first, so that the service registered next is asked for at once
                // (another test class replaces the registrations now and then).
                Domain.Airport.AirportManager.GetInstance(DateTime.UtcNow, installation.User);
                WebServiceFactoryFacade.RegisterControlPanelService(StandIn.Url("ControlPanelService"));
                AcuKwikHost.Register();

                var viewModel = new AcuKwikViewerViewModel(null);
                viewModel.ICAOCodes = "MUC, KJFK,X, EDDFX";

                Assert.Equal("MUC,KJFK,X,EDDFX", viewModel.ICAOCodes);
                Assert.Equal("guide of https://acukwik.invalid/airport/EDDM%2CKJFK?user=pilot1", Encoding.UTF8.GetString(viewModel.DocumentSource));
            }
        }
    }

    /// <summary>The document host of the control panel's AC-U-KWIK links: answers with the address it was asked for.</summary>
    internal class AcuKwikHost : IWebRequestCreate
    {
        public static void Register() => WebRequest.RegisterPrefix("https://acukwik.invalid/", new AcuKwikHost());

        public WebRequest Create(Uri uri) => new Request(uri);

        private class Request : WebRequest
        {
            private readonly Uri m_Uri;
            public Request(Uri uri) { m_Uri = uri; }
            public override Uri RequestUri => m_Uri;
            public override IWebProxy Proxy { get; set; }
            public override ICredentials Credentials { get; set; }
            public override string Method { get; set; } = "GET";
            public override WebHeaderCollection Headers { get; set; } = new WebHeaderCollection();
            public override WebResponse GetResponse() => new Response("guide of " + m_Uri.AbsoluteUri);
        }

        private class Response : WebResponse
        {
            private readonly byte[] m_Bytes;
            public Response(string text) { m_Bytes = Encoding.UTF8.GetBytes(text); }
            public override long ContentLength { get => m_Bytes.Length; set { } }
            public override WebHeaderCollection Headers => new WebHeaderCollection();
            public override Stream GetResponseStream() => new MemoryStream(m_Bytes);
        }
    }
}
