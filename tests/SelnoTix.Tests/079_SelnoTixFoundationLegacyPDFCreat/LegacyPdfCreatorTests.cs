using System;
using System.Collections.Generic;
using System.IO;
using SelnoTix.Foundation.LegacyPDFCreator;
using Xunit;

namespace SelnoTix.Tests.LegacyPdfCreatorTests
{
    public class LegacyPdfCreatorTests
    {
        private readonly string m_Path = Path.Combine(Path.GetTempPath(), "p079", Guid.NewGuid().ToString("N"));

        // The flight log goes to "PDF Flightlogs" under the path, named by a GUID.
        [Fact]
        public void FlightLogPdfIsWrittenToItsFolder()
        {
            var file = new FPDFFlightLogCreator(m_Path).GeneratePDFFlightLog("FLIGHT LOG NWL123 EKCH-ENGM\r\nTRIP FUEL 2340", "", "", true);

            Assert.True(File.Exists(file));
            Assert.Equal("PDF Flightlogs", Path.GetFileName(Path.GetDirectoryName(file.Replace('\\', '/'))));
            Assert.Contains("2340", PdfUtilitiesTests.PdfUtilitiesTests.PdfText(file));
        }

        // The route analysis gets the portrait header and goes to its own folder.
        [Fact]
        public void RouteAnalysisPdfIsPortrait()
        {
            var file = new FPDFFlightLogCreator(m_Path).GenerateRouteAnalaysisPDF("ROUTE EKCH DCT ESSA 0341NM");

            Assert.Contains("Route Analasysis Documents", file);
            using (var doc = UglyToad.PdfPig.PdfDocument.Open(file.Replace('\\', '/')))
            {
                var page = doc.GetPage(1);
                Assert.True(page.Height > page.Width);
                Assert.Contains("0341NM", page.Text);
                Assert.DoesNotContain("ServerPdfMaker", page.Text);
            }
        }

        // An output folder that cannot be made maps to the folder error, the engine's message kept inside.
        [Fact]
        public void FolderProblemMapsToTheOutputFolderError()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(m_Path));
            File.WriteAllText(m_Path, "a file where the folder should be");

            var ex = Assert.Throws<ASLegacyPDFCreatorException>(() => new FPDFFlightLogCreator(m_Path).GeneratePDFFlightLog("X", "", ""));

            Assert.Equal("Could not find Schengen or FlightLog folder. Reinstall application.", ex.Message);
            Assert.StartsWith("Folder existance problem:", ex.InnerException.Message);
        }

        // Anything else is the general generation error: here a fixed key given twice.
        [Fact]
        public void OtherFailuresMapToTheGeneralError()
        {
            var ex = Assert.Throws<ASLegacyPDFCreatorException>(() =>
                new FPDFFlightLogCreator(m_Path).GenerateATCPdf(new Dictionary<string, string> { { "sPdfType", "x" } }));

            Assert.Equal("Problem encountered with converting text to PDF.", ex.Message);
            Assert.IsType<ArgumentException>(ex.InnerException);
        }
    }
}
