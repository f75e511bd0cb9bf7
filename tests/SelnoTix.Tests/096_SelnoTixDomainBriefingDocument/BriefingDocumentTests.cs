using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Moq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using IMainLog = SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE.IMainLog;
using SelnoTix.Domain.BriefingDocument;
using SelnoTix.Domain.BriefingDocument.Entity;
using SelnoTix.Domain.BriefingDocument.Entity.BriefingDocumentSpecification;
using SelnoTix.Domain.BriefingDocument.Entity.RouteSpecificCharts;
using SelnoTix.Domain.BriefingDocument.Exceptions;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Utility.ASIoUtility;
using UglyToad.PdfPig;
using Xunit;

namespace SelnoTix.Tests.BriefingDocument
{
    /// <summary>
    /// Briefing documents of a flight EDDF-EGLL through the stand-in's chart and flight info PDF
    /// services. The flight specification and flight log are the interfaces that 036 implements
    /// (not yet built), so they are mocked with what the adapters read.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class BriefingDocumentTests
    {
        private readonly ASInterfaces.UserInterfaces.IUser m_User =
            new EUser(1, new EUserName("pilot1"), "secret1", new EAccount(1, "EDDF", "Frankfurt Air", new ASDirectory(Path.GetTempPath()), false));

        public BriefingDocumentTests()
        {
            WebServiceFactoryFacade.RegisterRSChartsService(StandIn.Url("RSChartsService"));
            WebServiceFactoryFacade.RegisterFlightInfoPDFService(StandIn.Url("FlightInfoPDFService"));
        }

        private static IAirport Airport(string icao) => Mock.Of<IAirport>(a => a.Identifier == icao);

        private static IEFlightSpecification FlightSpec()
        {
            var spec = new Mock<IEFlightSpecification>();
            spec.Setup(s => s.FLTNumber).Returns("123");
            spec.Setup(s => s.DepartureTime).Returns(new DateTime(2026, 12, 15, 10, 30, 0));
            spec.Setup(s => s.DepartureAirport).Returns(Airport("EDDF"));
            spec.Setup(s => s.DestinationAirport).Returns(Airport("EGLL"));
            spec.Setup(s => s.ALT1).Returns(Airport("KJFK"));
            spec.Setup(s => s.DestinationFIR).Returns("EGTT");
            return spec.Object;
        }

        /// <summary>
        /// A flight log with the recalculation and route text of PPS files (version 2 layout) and the
        /// main log's adequate airports and FIRs; routeText null leaves the route out.
        /// </summary>
        private static IFlightLog FlightLog(string routeText)
        {
            var content = new Mock<IEFlightLogFileContent>();
            // the version 2 header (34 fields), the four airport lines and the ten ATC value pairs
            content.Setup(c => c.RecalcFileContent).Returns("VER002,DLH123,PPS-DEMO,A320,EDDF EGLL,350" + string.Concat(Enumerable.Repeat(",0", 28))
                + string.Concat(Enumerable.Repeat("\n0,0,X,0,0,0,0,0", 4)) + string.Concat(Enumerable.Repeat("\n\"\"", 20)));
            content.Setup(c => c.RouteFileContent).Returns(routeText);
            content.Setup(c => c.MainLog).Returns(Mock.Of<IMainLog>(m => m.ADEQUATE == " ESSA " && m.NFIR == "EDGGEGTT"));
            var log = new Mock<IFlightLog>();
            log.Setup(l => l.MainLogContent).Returns(content.Object);
            return log.Object;
        }

        private static IFlightLog FlightLog() => FlightLog("VER002\n" + string.Join("\n", new[] { "EDDF", "NVO", "KOK", "EGLL" }.Select(i => "1," + i + "," + string.Join(",", Enumerable.Repeat("0", 25)))));

        private static EBriefingDocumentRequest Request(params IEBriefingDocumentSpecification[] specifications)
            => new EBriefingDocumentRequest { DocumentSpecifications = specifications.ToList() };

        private static string Text(object pdf)
        {
            using (var document = PdfDocument.Open((byte[])pdf))
                return string.Join("\n", document.GetPages().Select(p => p.Text));
        }

        [Fact]
        public void EachUserHasOneManager()
        {
            var other = new EUser(2, new EUserName("admin1"), "secret2", m_User.CurrentAccount);

            Assert.Same(MBriefingDocumentManager.Instance(m_User), MBriefingDocumentManager.Instance(m_User));
            Assert.NotSame(MBriefingDocumentManager.Instance(m_User), MBriefingDocumentManager.Instance(other));
        }

        // One chart document per chart the service made for the route; NOTAM and
        // weather specifications give no single documents.
        [Fact]
        public void SingleDocumentsAreTheRouteChartsOfTheRequest()
        {
            var request = Request(new EWindChartDocumentSpecification { GenerateForActualFlightLevel = true, GenerateForHigherFlightLevel = true },
                                  new ESignificantWeatherDocumentSpecification(), new ENOTAMSDocumentSpecification(), new EWXDocumentSpecification());

            var documents = MBriefingDocumentManager.Instance(m_User).GetBriefingDocuments(FlightSpec(), FlightLog(), request).ToList();

            Assert.Collection(documents, d => Assert.IsType<ECurrentFlightlevelWindAndTemperatureChart>(d), d => Assert.IsType<EHigherFlightlevelWindAndTemperatureChart>(d),
                              d => Assert.IsType<ESignificantWeatherChart>(d), d => Assert.IsType<ESignificantWeatherChart>(d));
            Assert.Equal(new[] { "350", "370", "100-450", "250-630" }, documents.Select(d => ((EBriefingDocumentMetaData)d.MetaDataCollection.Single()).FlightLevel));
            Assert.Contains("Route: EDDF NVO KOK EGLL", Text(documents[1].Data));
            Assert.Contains("Flight DLH123", Text(documents[1].Data));
        }

        // The charts, the NOTAM PDF and the weather PDF in one document.
        [Fact]
        public void BriefingPackageMergesChartsNotamsAndWeather()
        {
            var request = Request(new EVerticalCrossSectionDocumentSpecification(), new ENOTAMSDocumentSpecification(), new EWXDocumentSpecification());

            var package = MBriefingDocumentManager.Instance(m_User).GetBriefingPackage(FlightSpec(), FlightLog(), request);

            Assert.IsType<EMergedBriefingDocument>(package);
            Assert.Equal("CS", ((EBriefingDocumentMetaData)package.MetaDataCollection.Single()).DocumentID);
            string text = Text(package.Data);
            Assert.Contains("Vertical cross section", text);
            // NOTAMs of departure, destination, alternate and destination FIR, flight level band 10-999.
            Assert.Contains("NOTAM briefing 123-EDDF-EGLL", text);
            Assert.Contains("STD 202612151030  FL10 to FL999", text);
            Assert.Contains("A1234/26 RWY 07C/25C CLSD", text);
            Assert.Contains("A0890/26 RWY 04L/22R CLSD", text);
            Assert.Contains("B0101/26 DANGER AREA", text);
            // Weather of the airports and the adequate airports of the main log, FIRs of the main log.
            Assert.Contains("Weather briefing 123-EDDF-EGLL", text);
            Assert.Contains("METAR EGLL 150050Z", text);
            Assert.Contains("METAR ESSA 150050Z", text);
            Assert.Contains("FIRs: EDGG EGTT", text);
        }

        [Fact]
        public void NothingRequestedGivesNoPackage()
        {
            Assert.Null(MBriefingDocumentManager.Instance(m_User).GetBriefingPackage(FlightSpec(), FlightLog(), Request()));
        }

        // Without route text no chart is made: single documents are none, a package is an error.
        [Fact]
        public void ChartsWithoutARouteFail()
        {
            var adapter = new MRouteSpecificChartWebServiceAdapter(m_User);
            var request = Request(new EWindChartDocumentSpecification { GenerateForLowerFlightLevel = true });

            Assert.Empty(adapter.GetDocuments(FlightSpec(), FlightLog(null), request));
            Assert.Throws<ASBriefingDocumentException>(() => adapter.GetBriefingPackage(FlightSpec(), FlightLog(null), request));
        }
    }
}
