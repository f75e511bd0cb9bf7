using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using ASConfiguration;
using Microsoft.Win32;
using SelnoTix.Domain.ManagerFactory;
using SelnoTix.Foundation.LegacyPDFCreator;
using SelnoTix.Legacy;
using Xunit;

namespace SelnoTix.Tests.LegacyPdfCreatorTests
{
    /// <summary>
    /// The jobs that go through the engine's parameter hand-off, which finds its folders through the running
    /// application: the installation is written to the registry as the installer leaves it and the application
    /// started as the program starts it; the form template is put where the installer puts it.
    /// </summary>
    [Collection("Test collection for SelnoTix.Tests.ConfigurationsFoundation.RegistrySettingsTests")]
    public class InstalledPdfCreatorTests : IDisposable
    {
        private const string Vendor = @"SOFTWARE\SELNOTIX";
        private readonly string m_Shared = Path.Combine(Path.GetTempPath(), "p079i", Guid.NewGuid().ToString("N"));
        private readonly string m_Path = Path.Combine(Path.GetTempPath(), "p079i", Guid.NewGuid().ToString("N"));
        private readonly bool m_UserKeyExisted;

        public InstalledPdfCreatorTests()
        {
            using (var key = Registry.CurrentUser.OpenSubKey(Vendor)) m_UserKeyExisted = key != null;
            Directory.CreateDirectory(Path.Combine(m_Shared, "EKCH"));
            using (var root = Registry.LocalMachine.CreateSubKey(Vendor))
            {
                root.SetValue("CurrentVersion", "8.0");
                using (var install = root.CreateSubKey(@"8.0\InstallRoot")) install.SetValue("SharedDataPath", m_Shared);
                using (var nav = root.CreateSubKey(@"8.0\Common\NAV2\1"))
                {
                    nav.SetValue("Name", "2401");
                    nav.SetValue("ConnectionString", "Data Source=.");
                    nav.SetValue("ValidFrom", "2024-01-25");
                    nav.SetValue("ValidTo", "2024-02-21");
                }
                using (var border = root.CreateSubKey(@"8.0\Common\Border\1"))
                {
                    border.SetValue("Name", "World");
                    border.SetValue("ConnectionString", "Data Source=.");
                    border.SetValue("ValidFrom", "2020-01-01");
                }
                using (var intersection = root.CreateSubKey(@"8.0\Common\BorderIntersection\1"))
                {
                    intersection.SetValue("Name", "World");
                    intersection.SetValue("Directory", "GIS");
                    intersection.SetValue("ConnectionString", "Data Source=.");
                }
                using (var account = root.CreateSubKey(@"Accounts\1"))
                {
                    account.SetValue("Name", "Nordic Wings");
                    account.SetValue("ICAO_ID", "EKCH");
                }
            }
            using (var users = Registry.CurrentUser.CreateSubKey(Vendor + @"\Users"))
            {
                users.SetValue("CurrentUser", "1");
                using (var user = users.CreateSubKey("1"))
                {
                    user.SetValue("UserName", "NWLanna");
                    user.SetValue("Password", "#cHc=");
                    user.SetValue("CurrentAccount", "1");
                }
            }
            // The program has its settings manager's assembly (028) loaded when it starts the application.
            Assert.NotNull(typeof(SelnoTix.Domain.Configurations.EDomainSettings).Assembly);
            EApplication.StartApplication(new MManagerFactory());
            EApplication.StartApplication(MManagerFactory.Instance);
            EApplicationAccessor.SetApplicationInstance(EApplication.Instance);
        }

        // J2: the ICAO flight plan fields are written over the template from the configuration folder into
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

        // J4: the text PDF is written to the user's documents (PPSToPdf) and handed to the default reader,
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
            Registry.LocalMachine.DeleteSubKeyTree(Vendor, false);
            Registry.CurrentUser.DeleteSubKeyTree(m_UserKeyExisted ? Vendor + @"\Users" : Vendor, false);
            Directory.Delete(m_Shared, true);
        }
    }
}
