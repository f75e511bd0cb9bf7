using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using ASConfiguration;
using SelnoTix.Foundation.LegacyPDFCreator;
using SelnoTix.Legacy;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.LegacyPdfCreatorTests
{
    /// <summary>
    /// The jobs that go through the engine's parameter hand-off, which finds its folders through the running
    /// application: the installation is written to the registry as the installer leaves it and the application
    /// started as the program starts it; the form template is put where the installer puts it.
    /// </summary>
    [Collection(Installation.Collection)]
    public class InstalledPdfCreatorTests : IDisposable
    {
        private readonly Installation m_Installation = new Installation();
        private readonly string m_Path = Path.Combine(Path.GetTempPath(), "p079i", Guid.NewGuid().ToString("N"));

        public InstalledPdfCreatorTests()
        {
            EApplicationAccessor.SetApplicationInstance(EApplication.Instance);
        }

        // The ICAO flight plan fields are written over the template from the configuration folder into
        // "Full ICAO ATC Flightlogs"; empty fields are sent as a space.
        [Fact]
        public void AtcFormIsFilledInOverTheTemplate()
        {
            var config = MFileLocationsManager.Instance().ProgramDataConfigurationDir();
            Directory.CreateDirectory(config);
            var template = Path.Combine(config, "FullICAOATCForm_v2_0.pdf");
            File.Copy(Path.Combine(Path.GetDirectoryName(typeof(InstalledPdfCreatorTests).Assembly.Location), "FullICAOATCForm_v2_0.pdf"), template, true);
            var fields = new[] { "sDepAPT", "sSTD", "sDestAPT", "sTOA", "sATCRule", "sATCType", "sATCNum", "sATCWake", "sATCEqui", "sATCSSR",
                "sATCDep", "sATCTime", "sATCSpeed", "sATCFL", "sATCDest", "sATCEET", "sATCAlt1", "sATCAlt2", "sATCInfo", "sATCEndu", "sATCPers",
                "sATCRadi", "sATCSurv", "sATCJack", "sATCDing", "sATCCap", "sATCCover", "sATCColo", "sATCAcco", "sATCRem" }.ToDictionary(k => k, k => "");
            fields["sATCID"] = "NWL456";
            fields["sATCRoute"] = "DCT NEXEN DCT";
            fields["sATCPIC"] = "JENSEN";

            string file;
            try
            {
                file = new FPDFFlightLogCreator(m_Path).GenerateATCPdf(fields);
            }
            finally
            {
                File.Delete(template);
            }

            Assert.Contains("Full ICAO ATC Flightlogs", file);
            var text = PdfUtilitiesTests.PdfUtilitiesTests.PdfText(file.Replace('\\', '/'));
            Assert.Contains("FLIGHT PLAN", text);
            Assert.Contains("NEXEN", text);
            Assert.Contains("JENSEN", text);
        }

        // The text PDF is written to the user's documents (PPSToPdf) and handed to the default reader,
        // which this machine does not have.
        [Fact]
        public void TextPdfIsWrittenForTheReader()
        {
            var folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "PPSToPdf");
            var before = Directory.Exists(folder) ? Directory.GetFiles(folder) : new string[0];

            try { new FPDFFlightLogCreator(m_Path).GeneratePdfFromTextAndOpenInDefaultReader("BRIEFING NOTE RWY 22L"); }
            catch (Win32Exception) { }

            var made = Directory.GetFiles(folder).Except(before).ToList();
            Assert.Single(made);
            Assert.Contains("22L", PdfUtilitiesTests.PdfUtilitiesTests.PdfText(made[0]));
            File.Delete(made[0]);
        }

        public void Dispose()
        {
            m_Installation.Dispose();
        }
    }
}
