/*
 * Tests the files an account keeps under a temporary shared data path. User settings are assembled
 * from folders, company files and defaults; CorporateSettings.xml divisions are saved and read
 * back; the printer layout file is read, rewritten and refused when it is bad or missing; user
 * rights come from the crew briefing user service; and user names are split into prefix and name.
 * Each test instance gets its own folder, the constructor creates the Configuration and PPS
 * subfolders through the same settings lookup the code under test uses, and Dispose deletes the
 * folder. Tests that call services first register the endpoints in WebServiceFactoryFacade, so the
 * order of calls inside those tests matters.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ConfigurationUtilities;
using SelnoTix.Business.Configuration;
using PPSStamDataFields = SelnoTix.Business.Configuration.Providers.PPSStamDataProvider.PPSStamDataFields;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.Configurations;
using SelnoTix.Domain.Configurations.Adapters;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Configurations.Exceptions;
using SelnoTix.Domain.Configurations.UserRights;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ConfigurationsFoundation;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASUnits.Currency;
using Xunit;

namespace SelnoTix.Tests.DomainConfigurations
{
    /// <summary>
    /// The files of an account below the shared data path: CorporateSettings.xml in Configuration and
    /// ppsprt.pps in PPS. The services are those of the stand-in back-end, registered in the
    /// collection that shares the web service factories.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class AccountFilesTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own GUID-named folder
        /// and no test sees another's files.
        /// </summary>
        private readonly string shared = Path.Combine(Path.GetTempPath(), "p028", Guid.NewGuid().ToString("N"));
        private readonly EDomainSettings settings;
        private readonly EAccount account;
        private readonly EUser user;

        public AccountFilesTests()
        {
            // The settings point their shared data path at the temporary folder, so every
            // GetSharedDataDir lookup below resolves inside it.
            settings = new EDomainSettings("SELNOTIX", new MRegistrySettingsAdapter()) { SharedDataPath = new ASDirectory(shared) };
            // The account's directory is the shared path plus its ICAO code; the tests build the
            // same paths by hand to write and check files.
            account = new EAccount(1, "EDDF", "Frankfurt Air", new ASDirectory(Path.Combine(shared, "EDDF")), false);
            user = new EUser(1, new EUserName("FRAanna"), "s3cret", account);
            // The folders are made through GetSharedDataDir rather than by literal path, so they
            // are the ones the adapters read; the tests then rely on them being EDDF\Configuration
            // and EDDF\PPS.
            Directory.CreateDirectory(settings.GetSharedDataDir(PPSDataType.Configuration, account).Path);
            Directory.CreateDirectory(settings.GetSharedDataDir(PPSDataType.PPS, account).Path);
        }

        public void Dispose()
        {
            // Deletes recursively, including the cache folder and any .bck files the tests left.
            Directory.Delete(shared, true);
        }

        // A user's settings (also through 060's configuration for a logged-in user) join the domain folders, the company's
        // CorporateSettings.xml and ppsstam.dat and the defaults; the configuration service cannot
        // be reached here (the token service is), so nothing comes from it.
        [Fact]
        public void UserSettingsJoinFoldersCompanyFilesAndDefaults()
        {
            // Only the token service is registered to a reachable address; the configuration
            // address given to Config.Initialize is on port 9 of the local host, so that part
            // yields nothing.
            WebServiceFactoryFacade.RegisterTokenService(ASWebServices.StandIn.Url("TokenService"));
            Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(shared), "http://127.0.0.1:9", new DirectoryInfo(Path.Combine(shared, "cache"))));
            string corporate = Path.Combine(shared, "EDDF", @"Configuration\CorporateSettings.xml");
            Directory.CreateDirectory(Path.GetDirectoryName(corporate));
            // LocalTime is set to 0 in the Features division, which is why LocalTimeOnBool reads
            // false further down.
            File.WriteAllText(corporate, "<CorporateSettings><SettingsDivision Name=\"Features\"><Setting Key=\"LocalTime\" Value=\"0\"/></SettingsDivision></CorporateSettings>");
            // One field per index from 0 up to ReferenceAirport, all "0" except AvoidFIR, so only
            // that field carries a value the test checks.
            var fields = Enumerable.Repeat("0", (int)PPSStamDataFields.ReferenceAirport + 1).ToArray();
            // The value is written in quotes; the assertion on AvoidFIR shows the reader strips
            // them.
            fields[(int)PPSStamDataFields.AvoidFIR] = "\"LFFF,EDGG\"";
            File.WriteAllText(Path.Combine(shared, "EDDF", @"Configuration\ppsstam.dat"),
                string.Join("\r\n", fields.Select((f, i) => (f, i)).GroupBy(x => x.i / 10).Select(g => string.Join(",", g.Select(x => x.f)))));
            // The name keeps the account's prefix and adds a non-empty name part, which makes the
            // user valid; the last assertion shows that a bare prefix gets no settings.
            var anna = new EUser(7, new EUserName("FRA" + Guid.NewGuid().ToString("N")), "s3cret", account);

            IUserSettings userSettings = settings.SettingsInstance(anna);
            // A second call for the same user returns the cached instance, not a new one.
            Assert.Same(userSettings, settings.SettingsInstance(anna));
            // A user's Nav data folder is the account's local profile folder for Nav.
            Assert.Equal(settings.GetLocalProfileDataDir(PPSDataType.Nav, account).Path, userSettings.GetUserDataDir(PPSDataType.Nav).Path);
            Assert.Equal("LFFF,EDGG", userSettings.AvoidFIR);
            var configuration = ConfigurationHelper.GetConfiguration(anna);
            Assert.False(configuration.Features.LocalTimeOnBool);
            // Neither written file sets this value, so 400 comes from the defaults.
            Assert.Equal(400, configuration.Features.PPSConsoleTimeoutSecondsVer2);
            Assert.Null(settings.SettingsInstance(new EUser(8, new EUserName("FRA"), "x", account)));
        }

        // Company settings are saved by division into the account's CorporateSettings.xml (the
        // first change keeps a .bck of the file as it was) and read back by the division adapters.
        [Fact]
        public void CorporateSettingsDivisionsAreSavedAndReadBack()
        {
            // The adapter needs both the settings, for the account paths, and the user; the
            // returned object writes the divisions for an account.
            ICorporateSettings corporate = new MCorporateSettingsAdapter(settings, user).CreateCorporateSettings();
            var features = new EFeaturesSettings { LocalTimeOn = true, CompanyFuelAlias = "Reserve", PPSConsoleTimeoutSeconds = 90 };
            // Stored under the key IsCrewCsvVisible as "1", as the assertions on the Features
            // division show.
            features.SetDataEditorCsvVisible("crew.csv", true);
            corporate.SaveFeaturesSettings(account, features);
            // A second save into a different division of the same file; the .bck kept on the first
            // change stays in place.
            corporate.SaveCurrencySettings(account, new ECurrencySettings { EuroRate = ASMoney.Create<Dollar>(1.25) });

            string file = Path.Combine(shared, "EDDF", "Configuration", "CorporateSettings.xml");
            Assert.True(File.Exists(file + ".bck"));
            // Reads the saved XML back through the settings controller, not through the adapter
            // that wrote it, so the check covers the file itself.
            var tree = (FSettingsTree)FSettingsController.Instance().CorporateSettings(file, true);
            FSettingsTree division = tree.FindNode("Features");
            Assert.Equal("1", division.GetValue("LocalTime", null));
            Assert.Equal("Reserve", division.GetValue("CompanyFuelAlias", null));
            // PPSConsoleTimeoutSeconds is written under the key with the Ver2 suffix.
            Assert.Equal("90", division.GetValue("PPSConsoleTimeoutSecondsVer2", null));
            Assert.Equal("1", division.GetValue("IsCrewCsvVisible", null));
            // The euro rate survives the round trip to six decimal places when read back in
            // dollars.
            Assert.Equal(1.25, new MCurrencySettingsAdapter(tree).GetSettings().EuroRate.In<Dollar>(), 6);
        }

        // The three printer layouts of ppsprt.pps, and written back by UpdateSettings.
        [Fact]
        public void PrinterLayoutsAreReadAndWrittenBack()
        {
            string file = Path.Combine(shared, "EDDF", "PPS", "ppsprt.pps");
            // Three lines of four numbers; the reads below take the second value of line one, the
            // first of line two and the fourth of line three.
            File.WriteAllText(file, "80,66,10,2\n132,45,8,1\n96,60,9,3\n");
            var adapter = new MPPSPrinterSettingsAdapter(settings, user);
            IEPPSPrinterSettings printer = adapter.CreatePPSPrinterSettings();
            Assert.Equal(66, printer.FlightlogPrinterPortraitPageLengthLines);
            Assert.Equal(132, printer.FlightlogPrinterLandscapePageWidthCharacters);
            Assert.Equal(3, printer.PriceOfferPrinterLeftMargin);

            var changed = new Dictionary<PPSPrinterSettingsCodes, int>();
            // Codes 0 to 11 are set to code + 1, so code n should land in row n / 4, column n % 4;
            // code 11, the price offer left margin, becomes 12.
            for (int code = 0; code < 12; code++)
                changed[(PPSPrinterSettingsCodes)code] = code + 1;
            adapter.UpdateSettings(changed);
            Assert.Equal(new[] { "1,2,3,4", "5,6,7,8", "9,10,11,12" }, File.ReadAllLines(file));
            // A fresh adapter reads the rewritten file, which shows UpdateSettings saved to disk
            // rather than only in memory.
            Assert.Equal(12, new MPPSPrinterSettingsAdapter(settings, user).CreatePPSPrinterSettings().PriceOfferPrinterLeftMargin);
            adapter.Clean();
        }

        // A layout line needs four numbers; a missing file is named.
        [Fact]
        public void BadOrMissingPrinterFilesAreRefused()
        {
            // The fresh test folder holds no ppsprt.pps yet, so the first read fails.
            Assert.Throws<ASConfigurationsException>(() => new MPPSPrinterSettingsAdapter(settings, user).CreatePPSPrinterSettings());

            // One line with three values instead of four.
            File.WriteAllText(Path.Combine(shared, "EDDF", "PPS", "ppsprt.pps"), "80,66,10\n");
            var error = Assert.Throws<ASConfigurationsException>(() => new MPPSPrinterSettingsAdapter(settings, user).CreatePPSPrinterSettings());
            Assert.Contains("expected number of values", error.Message);
        }

        // Rights come from the crew briefing user service; the modules' editing rights are the administrator's;
        // a user it does not know gets none; a call that fails is asked again.
        [Fact]
        public void UserRightsComeFromTheCrewBriefingUserService()
        {
            // Port 1 on the local host gives a failing call; the rights manager answers false
            // rather than throwing.
            WebServiceFactoryFacade.RegisterCrewBriefingUserService("http://127.0.0.1:1/CrewBriefingUserService");
            Assert.False(MUserRightsManager.Instance.IsRight("ADMIN1", "secret2", EUserRightType.AdminRights));
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(ASWebServices.StandIn.Url("CrewBriefingUserService"));
            // After re-registering the working endpoint, the same question now succeeds, so the
            // earlier failure was not kept as the answer.
            Assert.True(MUserRightsManager.Instance.IsRight("ADMIN1", "secret2", EUserRightType.AdminRights));
            Assert.False(MUserRightsManager.Instance.IsRight("dispatch1", "secret3", EUserRightType.AdminRights));
            Assert.True(MUserRightsManager.Instance.IsRight("dispatch1", "secret3", EUserRightType.CompanySettingsAdminRights));
            var editing = new[] { EUserRightType.ScpuEditor, EUserRightType.eChangeAircraftConfiguration, EUserRightType.UR_CHG_BASE_DATA, EUserRightType.GenericEditor, EUserRightType.FlightLogLayout };
            // The user name differs in case from the earlier call and still matches.
            Assert.All(editing, right => Assert.True(MUserRightsManager.Instance.IsRight("admin1", "secret2", right)));
            Assert.All(editing, right => Assert.False(MUserRightsManager.Instance.IsRight("dispatch1", "secret3", right)));
            // A wrong password gives no rights, even for a right the user otherwise has.
            Assert.False(MUserRightsManager.Instance.IsRight("dispatch1", "wrong", EUserRightType.CompanySettingsAdminRights));
            Assert.Throws<ArgumentNullException>(() => MUserRightsManager.Instance.IsRight(null, "pw", EUserRightType.AdminRights));
        }

        // User names split after the account prefix; users are valid with a name part and an
        // account.
        [Fact]
        public void UserNamesAndUsers()
        {
            // Assigned from a string through EUserName's implicit conversion; the prefix is the
            // first three characters.
            EUserName name = "FRAanna";
            Assert.Equal("FRA", name.AccountPrefix);
            Assert.Equal("anna", name.NamePart);
            // A name of exactly three characters is all prefix.
            Assert.Equal("ABC", new EUserName("ABC").AccountPrefix);
            Assert.True(user.IsValid);
            // A name with only the prefix and no name part makes the user invalid.
            Assert.False(new EUser(2, new EUserName("FRA"), "x", account).IsValid);
            // A user without an account is invalid even when the name is complete.
            Assert.False(new EUser(2, name, "x", null).IsValid);
        }
    }
}
