/*
 * Tests the two file-based configuration sources on their own. AddCorporateDataXmlFile maps each
 * SettingsDivision and Setting to a Division:Key entry, and AddPPSStamDataFile reads ppsstam.dat's
 * comma-separated fields into StamData keys. Each test writes its file under a fresh temp folder,
 * builds a root and disposes its providers through Close. It then reads raw keys or binds
 * PPS8Configuration. StamFields and StamFile also seed the account folder in ConfigTests.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using Microsoft.Extensions.Configuration;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Business.Configuration.Providers.CorporateDataProvider;
using SelnoTix.Business.Configuration.Providers.PPSStamDataProvider;
using Xunit;

namespace SelnoTix.Tests.BusinessConfiguration
{
    public class ConfigurationSourcesTests
    {
        static string TempFile(string name, string text)
        {
            var dir = Path.Combine(Path.GetTempPath(), "p059", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            var path = Path.Combine(dir, name);
            // A null text leaves the file unwritten, which is how the missing-file case is made.
            if (text != null) File.WriteAllText(path, text);
            return path;
        }

        static void Close(IConfigurationRoot root)
        {
            // Only providers that implement IDisposable are disposed. The values already loaded
            // stay readable afterwards.
            foreach (var p in root.Providers.OfType<IDisposable>()) p.Dispose();
        }

        /// <summary>
        /// Only the locking value varies; OptimumFlDefaultOn is written as 1 in every case.
        /// </summary>
        static string Corporate(string lockingValue) =>
            "<CorporateSettings><SettingsDivision Name=\"Features\">" +
            $"<Setting Key=\"RouteDatabaseLocking\" Value=\"{lockingValue}\"/><Setting Key=\"OptimumFlDefaultOn\" Value=\"1\"/>" +
            "</SettingsDivision></CorporateSettings>";

        [Fact]
        public void CorporateSettingsXmlGivesDivisionKeysThatBindToTheFeatureSwitches()
        {
            var root = new ConfigurationBuilder().AddCorporateDataXmlFile(TempFile("CorporateSettings.xml", Corporate("0")), TimeSpan.FromHours(1)).Build();
            Close(root);
            Assert.Equal("0", root["Features:RouteDatabaseLocking"]);
            var features = root.Get<PPS8Configuration>().Features;
            Assert.False(features.RouteDatabaseLockingBool);
            Assert.True(features.OptimumFlDefaultOnBool);
            // PerformGridMoraCheck is absent from the file but binds true, so its default is true.
            Assert.True(features.PerformGridMoraCheckBool);
        }

        [Fact]
        public void CorporateSettingsAreReReadOnTheTimerAndAMissingFileGivesNoKeys()
        {
            var path = TempFile("CorporateSettings.xml", Corporate("0"));
            // The 100 ms interval makes the source re-read the file soon after the rewrite below.
            var root = new ConfigurationBuilder().AddCorporateDataXmlFile(path, TimeSpan.FromMilliseconds(100)).Build();
            var reloaded = new ManualResetEventSlim();
            // The callback is registered before the file is rewritten, so the reload cannot be
            // missed.
            root.GetReloadToken().RegisterChangeCallback(_ => reloaded.Set(), null);
            File.WriteAllText(path, Corporate("1"));
            Assert.True(reloaded.Wait(TimeSpan.FromSeconds(30)));
            // The new value is polled for after the token fires, with its own ten-second limit.
            Assert.True(SpinWait.SpinUntil(() => root["Features:RouteDatabaseLocking"] == "1", TimeSpan.FromSeconds(10)));
            Close(root);

            // A path whose file was never written gives an empty configuration rather than an
            // error.
            var missing = new ConfigurationBuilder().AddCorporateDataXmlFile(TempFile("CorporateSettings.xml", null), TimeSpan.FromHours(1)).Build();
            Close(missing);
            Assert.Empty(missing.AsEnumerable());
        }

        internal static string[] StamFields()
        {
            // One slot per field, up to and including the ReferenceAirport index, each defaulting
            // to "0".
            var fields = Enumerable.Repeat("0", (int)PPSStamDataFields.ReferenceAirport + 1).ToArray();
            fields[(int)PPSStamDataFields.AvoidFIR] = "\"EDDF,EDDM\"";
            fields[(int)PPSStamDataFields.FPLVer] = "\"OPTFL 2ALT SITAA CALVELIA\"";
            fields[(int)PPSStamDataFields.PriceJetFuelLiter] = "1.25";
            // "n/a" is not a number and binds to NaN on PriceAvGasLiterDouble.
            fields[(int)PPSStamDataFields.PriceAvGasLiter] = "n/a";
            // The 24 fields from Country1 on get C1 to C24, and these join with semicolons into
            // PriceCalcCountries.
            for (int i = 0; i < 24; i++) fields[(int)PPSStamDataFields.Country1 + i] = "C" + (i + 1);
            return fields;
        }

        // ppsstam.dat is written ten fields a line: the field number counts across lines.
        internal static string StamFile(string[] fields) =>
            string.Join("\r\n", fields.Select((f, i) => (f, i)).GroupBy(x => x.i / 10).Select(g => string.Join(",", g.Select(x => x.f))));

        [Fact]
        public void PPSStamDataFieldsBecomeStamDataKeysAndFlags()
        {
            var root = new ConfigurationBuilder().AddPPSStamDataFile(TempFile("ppsstam.dat", StamFile(StamFields())), TimeSpan.FromHours(1)).Build();
            Close(root);
            Assert.Equal(string.Join(";", Enumerable.Range(1, 24).Select(i => "C" + i)), root["StamData:PriceCalcCountries"]);
            var stam = root.Get<PPS8Configuration>().StamData;
            Assert.Equal("EDDF,EDDM", stam.AvoidFIR);
            // OPTFL, 2ALT and CALVELIA in FPLVer set their flags, and the string also yields
            // exactly one FMS provider, SITA, which uploads by default.
            Assert.True(stam.IsOptimumFlightlevel && stam.IsCALVELIA && stam.SecondALT);
            Assert.False(stam.IsITX);
            Assert.Equal(1.25, stam.PriceJetFuelLiterDouble);
            Assert.True(double.IsNaN(stam.PriceAvGasLiterDouble));
            var fms = Assert.Single(stam.GetFMSProviders);
            Assert.Equal(FMSProviderType.SITA, fms.FMSType);
            Assert.True(fms.UploadFlightsToFMSAsDefault);
            Assert.Equal("2ALT", PPSStamDataSettingsHelper.GetCodeName(StamDataFplVerCodes.SecondALT));
            Assert.Equal("OPTFL", PPSStamDataSettingsHelper.GetCodeName(StamDataFplVerCodes.OPTFL));
        }

        [Fact]
        public void AShortPPSStamDataFileGivesNoKeys()
        {
            // Cut to its first 60 fields, the file yields no keys at all rather than a partial
            // set.
            var root = new ConfigurationBuilder().AddPPSStamDataFile(TempFile("ppsstam.dat", StamFile(StamFields().Take(60).ToArray())), TimeSpan.FromHours(1)).Build();
            Close(root);
            Assert.Empty(root.AsEnumerable());
        }
    }
}
